' Launches an Access .mde that sits beside this executable, using an installed Access. Form1_Load
' drives every step in order. It checks that the .mde exists, then looks in the registry for
' Access 14 or 10, and after that for 16 or 15. It shows four-language message boxes when the file
' is missing or no usable Access is found. Before starting MSAccess.exe it writes a per-run
' Trusted Locations key under HKEY_CURRENT_USER for the startup folder, waits for Access to exit,
' and deletes that key in a Finally block. The three class fields carry the registry location and
' the key suffix from the load step to the create and delete helpers.
Imports Microsoft.Win32
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices

Public Class Form1
    ''' <summary>
    ''' rootKeyName, trustedLocationsKeyName and locationKeySuffix are set in Form1_Load before
    ''' CreateKeyForAccess and DeleteKeyForAccess read them. The delete only finds this run's key
    ''' while they keep those values.
    ''' </summary>
    Dim rootKeyName As String
    ''' <summary>
    ''' Holds a path relative to HKEY_CURRENT_USER that matches the version the probe found. For
    ''' example, it is SOFTWARE\Microsoft\Office\14.0\Access\Security\Trusted Locations when Access
    ''' 14 is installed.
    ''' </summary>
    Dim trustedLocationsKeyName As String
    ''' <summary>
    ''' Holds the 18-digit timestamp that CreateKeyForAccess appended to the fixed key-name prefix.
    ''' DeleteKeyForAccess rebuilds the same name from it.
    ''' </summary>
    Dim locationKeySuffix As String

    ''' <summary>
    ''' Runs the whole program during form load. Each early exit pairs Application.Exit with Exit
    ''' Sub, because Application.Exit only asks the message loop to stop and then returns, so the
    ''' later steps would otherwise still run.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim OSVersion As String = ""
        Dim bitness As String
        Dim AccessVersionLow As String
        Dim AccessVersionHigh As String
        Dim AccessVersion As String
        Dim exeName As String
        Dim MSAccessSecRegister As String
        Dim installed64bit As Boolean

        ' Keeps only the first three characters of the OS version string, which is the form
        ' compared against "5.1" later. A two-digit major version keeps its dot, giving "10.".
        OSVersion = Mid(My.Computer.Info.OSVersion, 1, 3)
        bitness = ""
        ' Yields "32" or "64" for the running process, which also picks the registry branch that
        ' IsVersionInstalled reads.
        bitness = GetBitness()

        exeName = ""
        ' Drops the last four characters, assumed to be ".exe", so "C:\App\Foo.exe" becomes
        ' "C:\App\Foo". The database is then expected at "C:\App\Foo.mde".
        exeName = Application.ExecutablePath.Substring(0, Application.ExecutablePath.Length - 4)
        exeName = exeName.Trim
        If Not My.Computer.FileSystem.FileExists(exeName & ".mde") Then
            DisplayErrorMessageMdeFileMissing(exeName)
            Application.Exit()
            Exit Sub
        End If

        AccessVersion = ""
        MSAccessSecRegister = ""

        AccessVersionLow = ""
        AccessVersionHigh = ""
        ' Try to get Access version lower than 2013
        AccessVersionLow = GetVersionLow(OSVersion, bitness, MSAccessSecRegister) '--> test access 2010
        If AccessVersionLow <> "" Then
            AccessVersion = AccessVersionLow
        Else
            ' No Access version lower than 2013 installed on this computer
            ' Try to get Access version higher than 2010
            AccessVersionHigh = GetVersionHigh(OSVersion, bitness, MSAccessSecRegister)
            ' Only affects which runtime version the messages recommend. When it is True they
            ' recommend 2002 instead of 2010.
            installed64bit = IsAccess2010_64bitInstalled(OSVersion, bitness)
            If AccessVersionHigh <> "" Then
                ' Access version higher than 2010 is installed on this computer
                ' Display message Yes/No to the user
                Dim result As MsgBoxResult
                ' Yes quits without launching anything. No continues with the newer install.
                result = DisplayMessageAccessHighVersion(installed64bit)
                ' If user click Yes to exit the application: exit
                If result = MsgBoxResult.Yes Then
                    Application.Exit()
                    Exit Sub
                    ' Else use access version higher than 2010
                Else
                    AccessVersion = AccessVersionHigh
                    ' But there is a risk with ACCDB file with higher version: necessity to give options in Access Secutity Trust Center to avoid warning messages.
                End If
            Else
                ' No access version installed: exit
                DisplayErrorMessageAccessNotInstalled(OSVersion, bitness, exeName, installed64bit)
                Application.Exit()
                Exit Sub
            End If
        End If

        ' Access version lower than 2013 or access version higher than 2010 has been detected: use it
        rootKeyName = "HKEY_CURRENT_USER"
        ' IsVersionInstalled overwrites MSAccessSecRegister on every probe, and probing stops at
        ' the first hit. So this value is the Trusted Locations path of the version that was
        ' found.
        trustedLocationsKeyName = MSAccessSecRegister

        ' Must run before Access starts so the folder is already trusted when the database opens.
        ' The returned suffix is kept in locationKeySuffix so the same key can be deleted later.
        locationKeySuffix = CreateKeyForAccess()

        ' Launch database program with corresponding mde file and wait for completion
        Try
            ' AccessVersion is the InstallRoot folder, joined directly to MSAccess.exe, so that
            ' registry value must end with a backslash. The .mde path is wrapped in quotes so a
            ' folder name with spaces stays one argument.
            Dim p As Process = Diagnostics.Process.Start(AccessVersion & "MSAccess.exe", Chr(34) & exeName & ".mde" & Chr(34))
            p.WaitForExit()
        Finally
            ' The Finally runs whether Access exits normally or starting it throws. In both cases
            ' the trusted-folder entry does not outlive this run.
            DeleteKeyForAccess()
        End Try

        Application.Exit()
        Exit Sub
    End Sub

    Private Sub Form1_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

    End Sub

    ' Check if Access version 2010 is installed
    Private Function GetVersionLow(ByVal OSVersion As String, ByVal bitness As String, ByRef MSAccessSecRegister As String) As String
        Dim AccessVersionLow As String
        Dim pathVersion As String

        AccessVersionLow = ""
        pathVersion = ""
        ' Tries 14 first and falls back to 10 only when 14 is absent. The returned value is the
        ' install root folder, or an empty value when neither is present.
        If IsVersionInstalled(OSVersion, bitness, "14", pathVersion, MSAccessSecRegister) Then
            AccessVersionLow = pathVersion
            ' Exit
        Else ' Version 2010 is not installed: Check version 2002
            If IsVersionInstalled(OSVersion, bitness, "10", pathVersion, MSAccessSecRegister) Then
                AccessVersionLow = pathVersion
                ' Exit
            End If
        End If
        ' pathVersion holds the result of whichever probe ran last. That is the found install root
        ' on success, and "" or Nothing when both probes failed.
        AccessVersionLow = pathVersion
        ' Return value
        GetVersionLow = AccessVersionLow
    End Function

    ' Check if Access version higher than 2010 is installed
    Private Function GetVersionHigh(ByVal OSVersion As String, ByVal bitness As String, ByRef MSAccessSecRegister As String) As String
        Dim AccessVersionHigh As String
        Dim pathVersion As String

        AccessVersionHigh = ""
        pathVersion = ""
        ' Follows the same pattern as GetVersionLow with 16, then 15. When neither is found,
        ' MSAccessSecRegister is left pointing at 15.0 and an empty value is returned.
        If IsVersionInstalled(OSVersion, bitness, "16", pathVersion, MSAccessSecRegister) Then
            AccessVersionHigh = pathVersion
            ' Exit
        Else ' Version 2016 is not installed: Check version 2013
            If IsVersionInstalled(OSVersion, bitness, "15", pathVersion, MSAccessSecRegister) Then
                AccessVersionHigh = pathVersion
                ' Exit
            End If
        End If
        AccessVersionHigh = pathVersion
        ' Return value
        GetVersionHigh = AccessVersionHigh
    End Function

    ''' <summary>
    ''' Reads the InstallRoot Path value for Office major version n and reports whether it is
    ''' non-empty. It sets pathVersion and MSAccessSecRegister on every call, whether or not the
    ''' version is found. A missing value returns the "" default. A missing key returns Nothing,
    ''' which VB compares as equal to "", so both cases give False.
    ''' </summary>
    Private Function IsVersionInstalled(ByVal OSVersion As String, ByVal bitness As String, ByRef n As String, ByRef pathVersion As String, ByRef MSAccessSecRegister As String) As Boolean
        Dim bReturn As Boolean
        Dim officeKeyName As String
        Dim RegKey As String

        bReturn = False
        pathVersion = ""

        RegKey = ""
        ' A 32-bit process reading SOFTWARE\Microsoft\Office on 64-bit Windows is redirected to
        ' the 32-bit view by Windows. A 64-bit process reaches that same 32-bit view only through
        ' the explicit Wow6432Node path in the other branch.
        If bitness = "32" Then

            officeKeyName = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Office\"
            pathVersion = Registry.GetValue(officeKeyName & n & ".0\Access\InstallRoot", "Path", "")
            ' Read registry content to provide access to Sécurity Trust Center to indentified the application as Trusted location
            MSAccessSecRegister = ("SOFTWARE\Microsoft\Office\" & n & ".0\Access\Security\Trusted Locations")
        Else
            ' Read registry content to provide access to Sécurity Trust Center to indentified database as Trusted location
            officeKeyName = "HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Microsoft\Office\"
            pathVersion = Registry.GetValue(officeKeyName & n & ".0\Access\InstallRoot", "Path", "")
            ' The Trusted Locations path has no Wow6432Node part in either branch, because it is
            ' later opened relative to HKEY_CURRENT_USER.
            MSAccessSecRegister = ("SOFTWARE\Microsoft\Office\" & n & ".0\Access\Security\Trusted Locations")
        End If
        If pathVersion <> "" Then
            ' Return value
            bReturn = True
        End If
        IsVersionInstalled = bReturn
    End Function

    ''' <summary>
    ''' Only a 64-bit process checks anything here. It reads the 14.0 InstallRoot outside
    ''' Wow6432Node, which for that process is the 64-bit view, so True means a 64-bit Access 14 is
    ''' present. A 32-bit process always gets False.
    ''' </summary>
    Private Function IsAccess2010_64bitInstalled(ByVal OSVersion As String, ByVal bitness As String) As Boolean
        Dim bReturn As Boolean
        Dim officeKeyName As String
        Dim pathVersion As String
        Dim n As String

        pathVersion = ""
        If bitness = "64" Then
            n = "14"

            officeKeyName = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Office\"
            pathVersion = Registry.GetValue(officeKeyName & n & ".0\Access\InstallRoot", "Path", "")
        End If

        If pathVersion <> "" Then
            ' Return value
            bReturn = True
        Else
            bReturn = False
        End If
        IsAccess2010_64bitInstalled = bReturn
    End Function

    ''' <summary>
    ''' Shows one Yes/No box with the same text in English, German, French and Dutch, and returns
    ''' the button pressed. The caller treats Yes as a request to exit.
    ''' </summary>
    Private Function DisplayMessageAccessHighVersion(ByVal installed64 As Boolean) As MsgBoxResult
        Dim result As MsgBoxResult
        Dim titleEnglish, titleGermany, titleFrance, titleHolland As String
        Dim messageEnglish, messageHolland, messageFrance, messageGermany As String
        Dim fullEnglish, fullGermany, fullFrance, fullHolland As String
        Dim youWantEnglish, youWantGermany, youWantFrance, youWantHolland As String
        Dim installedVersion As String

        If installed64 Then
            installedVersion = "2002"
        Else
            installedVersion = "2010"
        End If

        titleEnglish = "Access Version Higher than 2010 is installed on this computer."
        messageEnglish = "Because of some limitations of Access 2013 and Access 2015 it is recommended to exit, install Access " & installedVersion & " Run Time 32bit and then start application again"
        fullEnglish = titleEnglish & " " & messageEnglish
        youWantEnglish = "Do you want to exit now ?"
        titleGermany = "Auf diesem Computer ist eine höhere Version als Access 2010 installiert."
        messageGermany = "Aufgrund einiger Einschränkungen von Access 2013 und Access 2015 sollten Sie die Anwendung beenden, Access " & installedVersion & "-Runtime 32bit installieren und anschließend die Anwendung erneut starten."
        fullGermany = titleGermany & " " & messageGermany
        youWantGermany = "Möchten Sie sie jetzt beenden?"
        titleFrance = "Une version ultérieure ? Access" & ChrW(160) & "2010 est installée sur cet ordinateur."
        messageFrance = "En raison de certaines restrictions propres ? Access" & ChrW(160) & "2013 et 2015, nous vous recommandons de quitter l'application. Veuillez installer Access " & installedVersion & " Runtime  32bit , puis relancer le logiciel."
        fullFrance = titleFrance & " " & messageFrance
        youWantFrance = "Voulez-vous quitter l'application maintenant" & ChrW(160) & "?" & ChrW(160)
        titleHolland = "Op deze computer is een nieuwere versie dan Access 2010 ge?nstalleerd."
        messageHolland = "Vanwege enkele beperkingen van Access 2013 en Access 2015 wordt het aanbevolen af te sluiten, Access " & installedVersion & " RunTime  32bit te installeren en vervolgens de toepassing opnieuw te starten."
        fullHolland = titleHolland & " " & messageHolland
        youWantHolland = "Wilt u nu afsluiten?"

        result = MsgBox(fullEnglish & vbNewLine & youWantEnglish & vbNewLine & vbNewLine & _
                        fullGermany & vbNewLine & youWantGermany & vbNewLine & vbNewLine & _
                        fullFrance & vbNewLine & youWantFrance & vbNewLine & vbNewLine & _
                        fullHolland & vbNewLine & youWantHolland & vbNewLine & vbNewLine, MsgBoxStyle.YesNo, "")

        DisplayMessageAccessHighVersion = result

    End Function

    Private Sub DisplayErrorMessageAccessNotInstalled(ByVal OSVersion As String, ByVal bitness As String, ByVal exeName As String, ByVal installed64bit As Boolean)
        Dim filename As String
        Dim splitFileName() As String

        ' Takes the last path segment for display, so "C:\App\Foo" becomes "Foo".
        splitFileName = Split(exeName, "\")
        filename = splitFileName(splitFileName.Length - 1)

        Dim titleEnglish, titleGermany, titleFrance, titleHolland As String
        Dim messageEnglish, messageHolland, messageFrance, messageGermany As String
        Dim fullEnglish, fullGermany, fullFrance, fullHolland As Object
        Dim installedVersion As String

        ' OSVersion "5.1" with bitness "64" always recommends 2002. Otherwise installed64bit
        ' decides, so "6.1", "64" and False gives 2010.
        If OSVersion = "5.1" And bitness = "64" Then
            installedVersion = "2002"
        Else
            If installed64bit Then
                installedVersion = "2002"
            Else
                installedVersion = "2010"
            End If
        End If
        titleEnglish = "Access (Runtime) 32-bit is required for the function of " & filename & ". Access (Runtime) 32-bit is not installed on this PC."
        messageEnglish = "Please insert your " & filename & " installation CD, install Access " & installedVersion & " Runtime 32-bit and then start " & filename & " again."
        fullEnglish = titleEnglish & " " & messageEnglish
        titleGermany = "Access (Runtime)  32-bit ist für die Funktion " & filename & " erforderlich"
        messageGermany = "Access (Runtime) ist auf diesem PC nicht installiert. Bitte legen Sie Ihre Installations-CD für " & filename & " ein, installieren Sie Access " & installedVersion & "-Runtime 32-bit und starten Sie anschließend " & filename & " erneut."
        fullGermany = titleGermany & " " & messageGermany
        titleFrance = "Vous devez disposer d'Access (Runtime)  32-bit pour utiliser " & filename & ". Access (Runtime)  32-bit n'est pas installé sur ce PC."
        messageFrance = "Veuillez insérer votre CD d'installation de " & filename & ", installer Access " & installedVersion & " Runtime  32-bit, puis redémarrer " & filename & "."
        fullFrance = titleFrance & " " & messageFrance
        titleHolland = "Access (Runtime)  32-bit is vereist voor de werking van " & filename & ". Access (Runtime)  32-bit is niet ge?nstalleerd op deze pc."
        messageHolland = "Plaats de installatie-cd van " & filename & " in de speler, installeer Access " & installedVersion & " Runtime 32-bit en start " & filename & " vervolgens opnieuw."
        fullHolland = titleHolland & " " & messageHolland

        MsgBox(fullEnglish & vbNewLine & vbNewLine & fullGermany & vbNewLine & vbNewLine & _
               fullFrance & vbNewLine & vbNewLine & fullHolland, MsgBoxStyle.Critical, _
               "Access (Runtime) not installed / Access (Runtime) ist nicht installiert / Access (Runtime) n'est pas installé / Access (Runtime) is niet geinstalleerd.")

    End Sub

    ''' <summary>
    ''' Shows a critical box in four languages naming the missing .mde. The titles use the full path
    ''' without its extension, built the same way as in Form1_Load.
    ''' </summary>
    Private Sub DisplayErrorMessageMdeFileMissing(ByVal exeName As String)
        Dim filename As String
        Dim splitFileName() As String

        splitFileName = Split(exeName, "\")
        filename = splitFileName(splitFileName.Length - 1)

        Dim titleEnglish, titleGermany, titleFrance, titleHolland As String
        Dim messageEnglish, messageHolland, messageFrance, messageGermany As String
        Dim fullEnglish, fullGermany, fullFrance, fullHolland As Object
        titleEnglish = "File " & exeName & ".mde is missing."
        messageEnglish = "Please insert " & filename & " installation CD and reinstall."
        fullEnglish = titleEnglish & vbNewLine & messageEnglish
        titleGermany = "Die Datei " & exeName & ".mde fehlt."
        messageGermany = "Bitte legen Sie die Installations-CD für " & exeName & " ein und installieren Sie erneut."
        fullGermany = titleGermany & vbNewLine & messageGermany
        titleFrance = "Le fichier " & exeName & ".mde est absent."
        messageFrance = "Veuillez insérer le CD d'installation de " & exeName & " pour réinstaller cette application."
        fullFrance = titleFrance & vbNewLine & messageFrance
        titleHolland = "Bestand " & exeName & ".mde ontbreekt."
        messageHolland = "Plaats de installatie-cd van " & exeName & " in de speler en installeer opnieuw."
        fullHolland = titleHolland & vbNewLine & messageHolland

        MsgBox(fullEnglish & vbNewLine & vbNewLine & fullGermany & vbNewLine & vbNewLine & _
               fullFrance & vbNewLine & vbNewLine & fullHolland, MsgBoxStyle.Critical, _
               "Installation error / Installationsfehler / Erreur d'installation / Installatiefout")

    End Sub

    ''' <summary>
    ''' Writes a Trusted Locations entry for the folder that holds the executable and returns the
    ''' timestamp suffix that names it, so DeleteKeyForAccess can find that same key. Form1_Load
    ''' must set rootKeyName and trustedLocationsKeyName before this runs.
    ''' </summary>
    Private Function CreateKeyForAccess() As String
        Dim sKey As String
        Dim startupPath As String
        Dim startDate As DateTime
        Dim year, month, day, hour, minute, second, millisecond As String

        ' Create temporary key for Access Trust Local
        startupPath = Application.StartupPath
        startupPath = startupPath.Trim
        startDate = DateTime.Now
        year = Format(startDate.Year, "0000")
        month = Format(startDate.Month, "00")
        day = Format(startDate.Day, "00")
        hour = Format(startDate.Hour, "00")
        minute = Format(startDate.Minute, "00")
        second = Format(startDate.Second, "00")
        millisecond = Format(startDate.Millisecond, "0000")
        ' Field widths are 4+2+2+2+2+2+4, so the suffix is always 18 digits. A millisecond value
        ' of 7 becomes "0007". Two runs started within the same millisecond would produce the same
        ' key name.
        sKey = year & month & day & "" & hour & minute & second & "" & millisecond

        ' trustedLocationsKeyName is relative to HKEY_CURRENT_USER, but Registry.SetValue needs a
        ' name that starts with the hive, which is why rootKeyName is prefixed there.
        Registry.CurrentUser.CreateSubKey(trustedLocationsKeyName & "\LocationFluke" & sKey).Close()
        ' Path is the trimmed startup folder, which is also the folder Form1_Load checked for the
        ' .mde. So the database Access opens lies inside the trusted folder.
        Registry.SetValue(rootKeyName & "\" & trustedLocationsKeyName & "\LocationFluke" & sKey, "Path", startupPath)
        Registry.SetValue(rootKeyName & "\" & trustedLocationsKeyName & "\LocationFluke" & sKey, "Description", "Path of Contoso DMS 1.7.mde")

        CreateKeyForAccess = sKey
    End Function

    ''' <summary>
    ''' Scans the Trusted Locations subkeys and deletes the one whose full name matches this run's
    ''' key, comparing without regard to case. RegistryKey.ToString returns the hive-qualified name,
    ''' which is why rootKeyName is placed in front of the comparison string.
    ''' </summary>
    Private Sub DeleteKeyForAccess()
        Dim i As Integer
        Dim trustedLocations As RegistryKey = Registry.CurrentUser.OpenSubKey(trustedLocationsKeyName, False)
        Dim locationKey As RegistryKey
        ' The names are captured once, and VB evaluates the For loop's upper bound once. So
        ' deleting the matching key inside the loop does not shift the indices still to be
        ' visited.
        Dim locationKeyNames() As String = trustedLocations.GetSubKeyNames
        ' Remove key identifying the application folder as Trusted location for current application
        For i = 0 To trustedLocations.SubKeyCount - 1
            locationKey = Registry.CurrentUser.OpenSubKey(trustedLocationsKeyName & "\" & locationKeyNames(i), False)
            If LCase(locationKey.ToString) = LCase(rootKeyName & "\" & trustedLocationsKeyName & "\LocationFluke" & locationKeySuffix) Then
                ' DeleteSubKey removes a child of the key it is called on. The path is therefore
                ' given relative to HKEY_CURRENT_USER rather than through the read-only
                ' locationKey.
                Registry.CurrentUser.DeleteSubKey(trustedLocationsKeyName & "\LocationFluke" & locationKeySuffix)
            End If
            locationKey.Close()
        Next
        trustedLocations.Close()
    End Sub

    ''' <summary>
    ''' Returns "64" or "32" from the pointer size of the running process: 8 bytes × 8 = 64 and 4
    ''' bytes × 8 = 32. The Integer result is converted to a String implicitly. It describes this
    ''' process, not Windows, so a 32-bit build on 64-bit Windows reports "32".
    ''' </summary>
    Private Function GetBitness() As String
        Dim bitness As String
        bitness = "32"
        bitness = Marshal.SizeOf(GetType(IntPtr)) * 8
        GetBitness = bitness
    End Function

End Class
