' Plain stand-in for DevExpress reporting, which no registry here serves. It holds only the members
' that the receipt report and its print plug-in call, and keeps what they set: no layout, rendering,
' preview or export.
Imports System.Collections.ObjectModel
Imports System.Drawing

Namespace DevExpress.XtraPrinting.Drawing
    Public Enum DirectionMode
        Horizontal
        ForwardDiagonal
    End Enum

    Public Class Watermark
        Public Property Text As String = ""
        Public Property TextDirection As DirectionMode
        Public Property ShowBehind As Boolean
        Public Property TextTransparency As Integer
        Public Property ForeColor As Color
    End Class
End Namespace

Namespace DevExpress.XtraReports.UI
    Public Class XtraReport
        Public Property DataSource As Object
        Public ReadOnly Property Watermark As New DevExpress.XtraPrinting.Drawing.Watermark
        Public Property ForeColor As Color
    End Class

    ''' <summary>One data binding: the control property that shows the data member of the source.</summary>
    Public Class XRBinding
        Public Property PropertyName As String
        Public Property DataSource As Object
        Public Property DataMember As String
    End Class

    Public Class XRBindingCollection
        Inherits Collection(Of XRBinding)

        Public Overloads Function Add(propertyName As String, dataSource As Object, dataMember As String) As XRBinding
            Dim binding As New XRBinding With {.PropertyName = propertyName, .DataSource = dataSource, .DataMember = dataMember}
            Add(binding)
            Return binding
        End Function
    End Class

    Public Class XRControl
        Public Property Text As String = ""
        Public Property Visible As Boolean = True
        Public ReadOnly Property DataBindings As New XRBindingCollection
    End Class

    Public Class XRLabel
        Inherits XRControl
    End Class

    Public Class XRTableCell
        Inherits XRControl
    End Class

    Public Class XRPictureBox
        Inherits XRControl
    End Class
End Namespace
