Imports Microsoft.VisualBasic.ApplicationServices

Namespace My

    ' The following events are available for MyApplication:
    ' Startup: Raised when the application starts, before the startup form is created.
    ' Shutdown: Raised after all application forms are closed.  This event is not raised if the application terminates abnormally.
    ' UnhandledException: Raised if the application encounters an unhandled exception.
    ' StartupNextInstance: Raised when launching a single-instance application and the application is already active.
    ' NetworkAvailabilityChanged: Raised when the network connection is connected or disconnected.
    Partial Friend Class MyApplication

        ''' <summary>
        ''' Whether the specification database manager is to be run when the application starts
        ''' (frmEditSettings offers the choice); kept with the user settings.
        ''' </summary>
        Public Shared Property RunDBManager As Boolean
            Get
                Return My.Settings.RunDBManager
            End Get
            Set(value As Boolean)
                My.Settings.RunDBManager = value
            End Set
        End Property

        Private Sub MyApplication_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
            ' Must run before anything opens the specification database: its connection string
            ' resolves |DataDirectory| against the folder set here. A missing folder or database
            ' ends the application before the main form is created.
            Try
                Global.MDT.UtilFuncs.InitializeDB()
                Global.MDT.Driver.INSTANCE.Interface = Global.MDT.Driver.InterfaceEnum.PRIMARY_GUI
            Catch ex As ApplicationException
                System.Windows.Forms.MessageBox.Show(ex.Message, "Application Failed",
                                                     System.Windows.Forms.MessageBoxButtons.OK,
                                                     System.Windows.Forms.MessageBoxIcon.Error)
                e.Cancel = True
            End Try
        End Sub

    End Class

End Namespace
