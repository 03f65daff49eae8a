' Stand-in for the Janus GridEX grid control, which no package registry serves. It holds only
' the members that frmCompany calls and sets: a DataGridView that shows the table given as
' DataSource, with the Janus style properties kept as plain values that change nothing.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Janus.Windows.GridEX

    Public Enum BorderStyle
        None
        Flat
    End Enum

    Public Enum ButtonAppearance
        Standard
        Skype
    End Enum

    Public Enum GridLineStyle
        Solid
        Dashed
    End Enum

    Public Enum Appearance
        Normal
        Flat
    End Enum

    Public Enum ScrollBars
        None
        Both
    End Enum

    Public Enum ThemedArea
        None
    End Enum

    Public Class GridEXFormatStyle
        Public Property BackColor As Color
        Public Property ForeColor As Color
        Public Property Appearance As Appearance
        Public Property Blend As Single
    End Class

    Public Class GridEXControlStyle
        Public Property ButtonAppearance As ButtonAppearance
        Public Property ControlColor As Color
        Public Property ControlTextColor As Color
        Public Property HoverBaseColor As Color
        Public Property ScrollBarColor As Color
    End Class

    Public Class GridEXLayout
        Public Property LayoutString As String
    End Class

    Public Class RowLoadEventArgs
        Inherits EventArgs
    End Class

    Public Class GridEX
        Inherits DataGridView

        Public Property AlternatingRowFormatStyle As New GridEXFormatStyle
        Public Shadows Property BorderStyle As BorderStyle
        Public Property ColumnAutoResize As Boolean
        Public Property ControlStyle As New GridEXControlStyle
        Public Property DesignTimeLayout As GridEXLayout
        Public Property EditorsControlStyle As New GridEXControlStyle
        Public Property EmptyRows As Boolean
        Public Property FlatBorderColor As Color
        Public Property FlatBorderInHeaders As Boolean
        Public Property GridLineColor As Color
        Public Property GridLineStyle As GridLineStyle
        Public Property GroupByBoxVisible As Boolean
        Public Property GroupRowFormatStyle As New GridEXFormatStyle
        Public Property HasEditorsControlStyle As Boolean
        Public Property HeaderFormatStyle As New GridEXFormatStyle
        Public Property RecordNavigator As Boolean
        Public Property RowFormatStyle As New GridEXFormatStyle
        Public Shadows Property ScrollBars As ScrollBars
        Public Property SelectedFormatStyle As New GridEXFormatStyle
        Public Property ThemedAreas As ThemedArea

        Public Event FormattingRow As EventHandler(Of RowLoadEventArgs)

        Private source As Object

        ''' <summary>Shows the table's current rows each time it is set, through a new view of it.</summary>
        Public Shadows Property DataSource As Object
            Get
                Return source
            End Get
            Set(ByVal value As Object)
                source = value
                MyBase.DataSource = If(TypeOf value Is System.Data.DataTable, New System.Data.DataView(CType(value, System.Data.DataTable)), value)
            End Set
        End Property

        ''' <summary>Commits the edit of the current cell into the bound DataTable.</summary>
        Public Sub UpdateData()
            CommitEdit(DataGridViewDataErrorContexts.Commit)
            EndEdit()
            If CurrentRow IsNot Nothing AndAlso TypeOf CurrentRow.DataBoundItem Is System.Data.DataRowView Then
                CType(CurrentRow.DataBoundItem, System.Data.DataRowView).EndEdit()
            End If
        End Sub
    End Class
End Namespace
