Partial Public Class PleaseWait

    'Windows Form Designer required method.
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Replaces the default label text; Label1 exists only after InitializeComponent runs.
    ''' </summary>
    Public Sub New(ByRef Message As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Label1.Text = Message
    End Sub

    Private WaitThread As System.Threading.Thread

End Class
