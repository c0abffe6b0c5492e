' At startup, registers an assembly resolver and then creates the installation folders, migrates
' old configuration and copies resource files through InstallationManager. The resolver looks for
' missing assemblies in a "bin" folder beside the executable and skips resource and serializer
' requests. It logs failures instead of throwing. Initialization also drops the splash screen's
' minimum display time.
Imports System.IO

Namespace My
    Partial Friend Class MyApplication
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            ' Added before the InstallationManager calls, so any assembly those calls need from
            ' bin can already be resolved.
            AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveAssemblyFromBin

            InstallationManager.CreateDirectories()
            InstallationManager.MigrateOldConfig()
            InstallationManager.CopyResourceFiles()
        End Sub

        ''' <summary>
        ''' Loads assemblies that default probing does not find from the
        ''' `bin\&lt;name>.dll` folder next to the executable.
        ''' </summary>
        Private Function ResolveAssemblyFromBin(sender As Object, args As ResolveEventArgs) As System.Reflection.Assembly
            ' Declared outside the Try so the Catch can report the parsed short name, or the raw
            ' requested name when parsing itself failed.
            Dim name As System.Reflection.AssemblyName = Nothing
            Try
                name = New System.Reflection.AssemblyName(args.Name)

                ' WinForms asks for <Name>.resources / .XmlSerializers; not on disk.
                If name.Name.EndsWith(".resources", StringComparison.OrdinalIgnoreCase) _
                        OrElse name.Name.EndsWith(".XmlSerializers", StringComparison.OrdinalIgnoreCase) Then
                    Return Nothing
                End If

                Dim candidate As String = Path.Combine(Path.GetDirectoryName(
                    System.Reflection.Assembly.GetExecutingAssembly().Location), "bin", name.Name & ".dll")

                If Not File.Exists(candidate) Then
                    SafeLog($"Assembly '{args.Name}' não encontrada: falta {candidate} (instalação incompleta?)")
                    Return Nothing
                End If

                Return System.Reflection.Assembly.UnsafeLoadFrom(candidate)
            Catch ex As Exception
                SafeLog($"Falha ao carregar '{If(name?.Name, args.Name)}' de bin\: {ex.GetType().Name}: {ex.Message}")
                ' Returning Nothing lets the runtime raise its normal load failure for the
                ' request.
                Return Nothing
            End Try
        End Function

        Private Shared Sub SafeLog(message As String)
            ' Keeps the resolver non-throwing if logging fails.
            Try
                AppLogger.Error(message, Nothing)
            Catch
            End Try
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>
        Protected Overrides Function OnInitialize(ByVal commandLineArgs As System.Collections.ObjectModel.ReadOnlyCollection(Of String)) As Boolean

            ' Zero means any splash screen is not held open for a minimum time.
            Me.MinimumSplashScreenDisplayTime = 0
            Return MyBase.OnInitialize(commandLineArgs)
        End Function
    End Class
End Namespace
