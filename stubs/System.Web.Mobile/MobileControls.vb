' Stand-in for ASP.NET's mobile controls: only what the page and its markup use, built on the
' Web Forms controls.
Namespace Global.System.Web.UI.MobileControls

    ''' <summary>A page on which only the active Form renders.</summary>
    Public Class MobilePage
        Inherits Page

        ''' <summary>The Form that renders: the one last set, else the first Form on the page.</summary>
        Public Property ActiveForm() As Form
            Get
                If ViewState("ActiveForm") IsNot Nothing Then Return CType(FindControl(CStr(ViewState("ActiveForm"))), Form)
                For Each control As Control In Controls
                    If TypeOf control Is Form Then Return CType(control, Form)
                Next
                Return Nothing
            End Get
            Set(ByVal value As Form)
                ViewState("ActiveForm") = value.ID
            End Set
        End Property
    End Class

    Public Class Form
        Inherits HtmlControls.HtmlForm

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            If CType(Page, MobilePage).ActiveForm Is Me Then MyBase.Render(writer)
        End Sub
    End Class

    Public Class TextBox
        Inherits WebControls.TextBox
    End Class

    Public Class TextView
        Inherits WebControls.Label
    End Class

    Public Class RequiredFieldValidator
        Inherits WebControls.RequiredFieldValidator
    End Class

    ''' <summary>A list with nothing selected at first; Selection is the selected item.</summary>
    Public Class SelectionList
        Inherits WebControls.ListBox

        Public ReadOnly Property Selection() As WebControls.ListItem
            Get
                Return SelectedItem
            End Get
        End Property
    End Class

    ''' <summary>A button that validates the page when CausesValidation is set, then raises Click.</summary>
    Public Class Command
        Inherits WebControls.Button
    End Class

End Namespace
