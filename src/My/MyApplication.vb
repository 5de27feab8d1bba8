Namespace My
    Partial Class MyApplication
        ''' <summary>
        ''' Keeps the app running after an unhandled exception; the user only sees the message box.
        ''' </summary>
        Private Sub MyApplication_UnhandledException(sender As Object, e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            ' Only the exception's Message is shown, so the user sees no stack trace or inner
            ' exception.
            MsgBox("O problema a intervenit (unhandled): " & vbNewLine & e.Exception.Message, MsgBoxStyle.Critical, "Problema intalnita")
            e.ExitApplication = False
        End Sub

        Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            ' Loads the bundled libraries before any code needs them.
            EmbeddedAssembly.LoadAssembly(System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & ".Newtonsoft.Json.dll", "Newtonsoft.Json.dll")
            ' The resource name is the executing assembly's name plus the file name, so an
            ' assembly named App looks up "App.Interop.IWshRuntimeLibrary.dll".
            EmbeddedAssembly.LoadAssembly(System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & ".Interop.IWshRuntimeLibrary.dll", "Interop.IWshRuntimeLibrary.dll")

            ' The runtime calls this handler whenever it cannot find a referenced assembly on its
            ' own, such as Newtonsoft.Json.
            AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf LoadAssemblyFromResource
        End Sub

        Private Function LoadAssemblyFromResource(sender As Object, args As ResolveEventArgs) As System.Reflection.Assembly
            Try
                Return EmbeddedAssembly.GetAssembly(args.Name)
            Catch ex As Exception
                ' Returning Nothing tells the runtime this handler could not resolve the assembly,
                ' so the load fails normally instead of throwing from inside the handler.
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
