-- Sample data for the start command and the tests. Store 9 has transactions but no store details.

INSERT INTO stores (store_code, outlet_ownership, store_brand_name, address2, address3, pincode) VALUES
    (1, 1, 'Fennoren Fashion', '12 Market Road', 'Kochi', '682001'),
    (2, 1, 'Fennoren Kids', 'Round East', 'Thrissur', ''),
    (3, 0, 'Franchise Outlet', 'MG Road', 'Kannur', '670001');

INSERT INTO products (product_code, product_name) VALUES
    (101, 'Cotton Shirt'),
    (102, 'Denim Jeans'),
    (103, 'Polo T-Shirt');

INSERT INTO internal_purchase_headers (id, store_code, txn_date, series, number, remarks, transaction_validity) VALUES
    (1, 1, '2026-07-15', 'IP', 1, 'Stock from central warehouse', 0),
    (2, 1, '2026-07-16', 'IP', 2, 'Cancelled transfer', 1),
    (3, 2, '2026-07-16', 'IP', 1, '', 0),
    (4, 3, '2026-07-17', 'IP', 1, '', 0),
    (5, 9, '2026-07-17', 'IP', 1, '', 0),
    (6, 2, '2026-07-18', 'IP', 2, 'Damaged in transit', 1);

INSERT INTO internal_purchase_lines (header_id, line_no, product_code, style, size_code, quantity, mrp) VALUES
    (1, 1, 101, 'SH-100', '40', 2, 499),
    (1, 2, 101, 'SH-100', '30', 1, 449),
    (1, 3, 101, 'SH-100', '40', 3, 499),
    (1, 4, 102, 'DN-200', '32', 1, 499),
    (1, 5, 102, 'DN-200', '42', 2, 599),
    (1, 6, 102, 'DN-200', '32', 1, 499),
    (1, 7, 103, 'PL-300', '44', 1, 399),
    (1, 8, 103, 'PL-300', '38', 2, 299),
    (1, 9, 103, 'PL-300', '38', 1, 299),
    (1, 10, 101, 'SH-101', 'M', 1, 549),
    (1, 11, 101, 'SH-101', 'M', 2, 549),
    (1, 12, 103, 'PL-301', 'F', 1, 199),
    (2, 1, 101, 'SH-100', '40', 1, 499),
    (3, 1, 102, 'DN-200', '42', 1, 599),
    (4, 1, 103, 'PL-300', '44', 2, 399),
    (5, 1, 101, 'SH-100', '30', 1, 449),
    (6, 1, 102, 'DN-200', '32', 1, 499);

-- Option 118 turns the watermark on and option 119 holds its text.
INSERT INTO options (first_key, option_id, store_code, option_value) VALUES
    (1, 118, 1, '1'),
    (1, 119, 1, 'cancelled');
