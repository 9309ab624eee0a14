Partial Public Class EulaSolo
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ' Ourshow - display this form, centered, in front of the main form, given the registration info
    Private Shared ES As EulaSolo = New EulaSolo()
    ''' <summary>
    ''' LoadFile expects an RTF file and replaces the box's earlier text on each call.
    ''' </summary>
    Friend Overloads Shared Sub OurShow()
        ' display the EULA itself by loading it from file and displaying the window
        ES.Box1.LoadFile(Activation_Component.RegistrationGlobals.EULA_path)
        ES.ShowDialog() ' Need to do this to make it modal (disable acceptance until user clicks on a button)
    End Sub

    ' close this form regardless of what button is pressed
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Setting DialogResult ends ShowDialog and hides the form without disposing it, so the
        ' shared ES can be shown again.
        ES.DialogResult = DialogResult.OK
    End Sub


End Class
