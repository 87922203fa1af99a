''' <summary>
''' Removes leftover touch-utility driver folders and Start menu entries, runs copy.bat and then
''' uninstall.bat from the current directory, and installs three packages only where their main
''' executable is absent. Main runs every step in a fixed order. Each removal sits in its own Try
''' with an empty Catch, so a missing folder never stops later steps. GetUser supplies the account
''' name used for the per-user Start menu path.
''' </summary>
Module Module1

    Sub Main()
        Dim User As String
        Dim attrib As Date
        User = GetUser()
        'delete pcc files from windows\driver
        Try
            ' Kill deletes only files, so RmDir afterwards still fails on any remaining subfolder,
            ' and that error is ignored.
            Kill("c:\windows\driver\pcc\*.*")
        Catch e1 As Exception
        End Try
        Try
            RmDir("c:\windows\driver\pcc")
        Catch e2 As Exception
        End Try
        'delete biosutil files from windows\driver
        Try
            Kill("c:\windows\driver\biosutil\*.*")
        Catch e3 As Exception
        End Try
        Try
            RmDir("c:\windows\driver\biosutil")
        Catch e4 As Exception
        End Try
        'delete touchpanel files from windows\driver
        Try
            Kill("c:\windows\driver\touchpanel\*.*")
        Catch e5 As Exception
        End Try
        Try
            RmDir("c:\windows\driver\touchpanel")
        Catch e6 As Exception
        End Try
        'check for copy batch file
        Try
            ' FileDateTime throws if the batch file is absent; the When filter shows the message
            ' only then, so other failures propagate out of Main.
            attrib = FileDateTime(CurDir() & "\copy.bat")
            ' Waiting on the hidden batch ensures copying finishes before uninstall.bat starts.
            Shell(CurDir() & "\copy.bat", vbHide, True)
        Catch e As Exception When Not IO.File.Exists(CurDir() & "\copy.bat")
            MsgBox(CurDir() & " copy.bat missing")
        End Try
        'check for uninstall batch file
        Try
            attrib = FileDateTime(CurDir() & "\uninstall.bat")
            Shell(CurDir() & "\uninstall.bat", vbHide, True)
        Catch e As Exception When Not IO.File.Exists(CurDir() & "\uninstall.bat")
            MsgBox(CurDir() & " uninstall.bat missing")
        End Try
        'delete 'touch utility v3.2w from start menu
        Try
            Kill("c:\documents and settings\" & User & "\start menu\programs\touch utility v3.2w\*.*")
        Catch e7 As Exception
        End Try
        Try
            RmDir("c:\documents and settings\" & User & "\start menu\programs\touch utility v3.2w")
        Catch e8 As Exception
        End Try
        'delete system default 'touch utility v3.2w from start menu
        Try
            Kill("c:\documents and settings\default user\start menu\programs\touch utility v3.2w\*.*")
        Catch e9 As Exception
        End Try
        Try
            RmDir("c:\documents and settings\default user\start menu\programs\touch utility v3.2w")
        Catch e10 As Exception
        End Try
        'install fixes
        'bios utility
        Try
            ' An exception here means BIOSSU.exe is not installed, so the Catch runs the
            ' installer.
            attrib = FileDateTime("c:\Program Files\BIOS Setup Utility\BIOSSU.exe")
        Catch e11 As Exception
            Shell(CurDir() & "\BIOSutil\Silentbsu.exe", vbNormalFocus, True)
        End Try
        '  panel control center
        Try
            attrib = FileDateTime("C:\Program Files\PanelControlCenter\Pcc.exe")
        Catch e12 As Exception
            ' Shell passes the whole string as a command line, so -s reaches Setup.exe as an
            ' argument.
            Shell(CurDir() & "\pcc\Setup.exe -s", vbNormalFocus, True)
        End Try
        'touch panel
        Try
            attrib = FileDateTime("C:\Program Files\Touch Utility v3.3.4\Touch_Utility.exe")
        Catch e13 As Exception
            Shell(CurDir() & "\TouchPanel\setup.exe /silent", vbNormalFocus, True)
        End Try
    End Sub
    Function GetUser()
        ' For the name alice, the API writes alice plus Chr(0); InStr gives 6, and Left keeps 5
        ' characters, dropping the terminator and padding.
        Dim s As String = New String(" ", 25)
        GetUserName(s, 25)
        Return Left(s, InStr(s, Chr(0)) - 1)
    End Function
    Declare Function GetUserName Lib "advapi32.dll" Alias _
        "GetUserNameA" (ByVal lpBuffer As String, ByRef nSize As Integer) _
        As Integer
End Module
