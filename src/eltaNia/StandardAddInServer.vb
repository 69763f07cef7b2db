' Inventor add-in that, when loaded, defines five ribbon buttons, puts four of them on Tools-tab
' panels, turns the processor ID into a 16-digit customer ID, and checks a licence key file stored
' beside the assembly. The result goes into shared flags that the button handlers read:
' briraRa_Addin_Locker, briraRa_Lic_validation and briraRa_Lic_expiration. The interface button
' builds a mini toolbar whose controls run document tools: DXF export, k-factor setting, sheet
' metal conversion, parameter propagation, derived-part export and iLogic form display. Several of
' these tools add a temporary iLogic rule to the active document, run it once and delete it.
' Activate must run before the handlers, because most of them read g_inventorApplication, and
' Deactivate clears that value.
Imports Inventor
Imports System.Runtime.InteropServices
Imports System.Management
Imports System.IO
Imports System.Text
Imports System.Reflection
Namespace eltaNia
''' <summary>
''' Inventor finds and identifies the add-in server through this ProgId and class identifier, so
''' changing them separates the class from the way the add-in is registered.
''' </summary>
<ProgIdAttribute("eltaNia.StandardAddInServer"), _
GuidAttribute("ebe1fb9c-decd-42a4-84c3-ef045013a488")> _
Public Class StandardAddInServer
    Implements Inventor.ApplicationAddInServer

    ''' <summary>
    ''' Kept as a WithEvents field so that OnResetRibbonInterface stays connected for the life of
    ''' the add-in; that event is the only place that re-adds the panels after the user resets the
    ''' ribbon.
    ''' </summary>
    Private WithEvents m_uiEvents As Inventor.UserInterfaceEvents
    ''' <summary>
    ''' Each button definition is held WithEvents so that its OnExecute handler below stays
    ''' connected; Deactivate sets them to Nothing, which disconnects the handlers.
    ''' </summary>
    Private WithEvents m_helpButton As Inventor.ButtonDefinition
    Private WithEvents m_interfaceButton As Inventor.ButtonDefinition
    Private WithEvents m_licensingButton As Inventor.ButtonDefinition
    Private WithEvents m_automateButton As Inventor.ButtonDefinition
    Private WithEvents m_copyDesignButton As Inventor.ButtonDefinition

#Region "ApplicationAddInServer Members"

    ''' <summary>
    ''' Runs once per load in a fixed order. It stores the application object, creates the button
    ''' definitions, builds the ribbon panels on first load, reads the processor ID, derives the
    ''' customer ID, builds today's date as DDMMYYYY, and then validates the key file. Each later
    ''' step reads values set by the earlier ones: the licence check compares against
    ''' briraRa_Lic_Customer_uniqueID and briraRa_CurrentSystemTime, so those two steps must stay in
    ''' front of it. Every stage has its own Try, so one failing stage shows a message and the next
    ''' stage still runs.
    ''' </summary>
    Public Sub Activate(ByVal addInSiteObject As Inventor.ApplicationAddInSite, ByVal firstTime As Boolean) Implements Inventor.ApplicationAddInServer.Activate

        ' This method is called by Inventor when it loads the AddIn.
        ' The AddInSiteObject provides access to the Inventor Application object.
        ' The FirstTime flag indicates if the AddIn is loaded for the first time.

        ' Initialize Inventor app object.
        g_inventorApplication = addInSiteObject.Application

        ' Create the user interface manager events object and
        ' connect to its OnResetRibbonInterface event.
        m_uiEvents = g_inventorApplication.UserInterfaceManager.UserInterfaceEvents

        ' The same pair of picture objects backs every button definition created below, and the
        ' mini toolbar builds its own pair in the same way.
        Dim bigIcon As Object = PictureDispConverter.ToIPictureDisp(My.Resources.YourBigImage)
        Dim smallIcon As Object = PictureDispConverter.ToIPictureDisp(My.Resources.YourSmallImage)
        ' All five definitions are added to the application's single ControlDefinitions
        ' collection. The second argument of each call is the internal name that Inventor keys the
        ' definition on.
        Dim ControlDefs As ControlDefinitions = g_inventorApplication.CommandManager.ControlDefinitions

        ' Create the button definitions.
        m_copyDesignButton = ControlDefs.AddButtonDefinition("Copy Design", "briraRa_CopyDesign", CommandTypesEnum.kShapeEditCmdType, AddInClientID(), "Copy Design Tool", "This button provides briraRa Copy Design service", smallIcon, bigIcon, ButtonDisplayEnum.kDisplayTextInLearningMode)
        ' The Automate definition is created here but AddToUserInterface never places it on a
        ' panel. Its handler, m_automateButton_OnExecute, runs only when the definition is
        ' executed by its internal name.
        m_automateButton = ControlDefs.AddButtonDefinition("Automate", "Automate", CommandTypesEnum.kShapeEditCmdType, AddInClientID(), "Main Distribution Tool", "www.vendor.example", smallIcon, bigIcon, ButtonDisplayEnum.kDisplayTextInLearningMode)
        m_interfaceButton = ControlDefs.AddButtonDefinition("Interface", "briraRa_Selection", CommandTypesEnum.kShapeEditCmdType, AddInClientID(), "Selection Tool", "This button calls briraRa interface", smallIcon, bigIcon, ButtonDisplayEnum.kDisplayTextInLearningMode)
        m_licensingButton = ControlDefs.AddButtonDefinition("Licensing", "briraRa_FDistribution", CommandTypesEnum.kShapeEditCmdType, AddInClientID(), "Licencing info", "This button calls License manager.", smallIcon, bigIcon, ButtonDisplayEnum.kDisplayTextInLearningMode)
        m_helpButton = ControlDefs.AddButtonDefinition("Help", "briraRa_PDistribution", CommandTypesEnum.kShapeEditCmdType, AddInClientID(), "Main Distribution Tool", "www.vendor.example", smallIcon, bigIcon, ButtonDisplayEnum.kDisplayTextInLearningMode)

        ' Panels are built only when firstTime is True. On later loads this call is skipped, and a
        ' ribbon reset rebuilds the panels through m_uiEvents_OnResetRibbonInterface instead.
        If firstTime = True Then
            AddToUserInterface()
        End If

        ' Read the processor ID of this computer.
        Dim objMOS As ManagementObjectSearcher = New ManagementObjectSearcher("Select * From Win32_Processor")
        ' Get runs the WMI query. If the machine reports several processor objects, the loop
        ' overwrites briraRa_Lic_uniqueID each time, so the last object enumerated wins. If it
        ' reports none, the global keeps whatever value it had before.
        Dim objMOC As ManagementObjectCollection = objMOS.Get()
        Dim objMO As ManagementObject
        Try
            For Each objMO In objMOC
                ' The indexer returns an Object, which is stored in a shared global. If WMI gives
                ' no ProcessorID, the value is Nothing, and the ToUpper call in the next block
                ' throws into that block's Catch, so the customer ID is never set.
                briraRa_Lic_uniqueID = objMO("ProcessorID")
            Next
        Catch
            MsgBox("Error obtaining processor ID")
        End Try
        objMOS.Dispose()
        objMOS = Nothing

        ' Build the customer ID from the processor ID.
        Try
            ' Each character of the upper-cased processor ID becomes exactly one digit. For
            ' example, "0A98" maps 0→1, A→6, 9→8 and 8→1, giving "1681". The licence manager
            ' repeats this same code to show the user their ID, so the two copies must stay
            ' identical or the ID shown will never match the one checked.
            Dim code As String = briraRa_Lic_uniqueID
            Dim uppertext As String = code.ToUpper()

            Dim operatorcharacter As Char
            Dim counter As Integer = 0
            Dim counterA As Integer
            Dim newstring As String = ""
            Dim seedA As Integer
            ' Iterating a String yields Chars; each one is converted to a one-character String
            ' here so that IsNumeric and the Select Case string labels can test it.
            For Each character As String In uppertext
                counter += 1
                ' Digits follow the rule in the comment below, so the results stay in 1 to 8: 0 to
                ' 7 become 1 to 8, 8 becomes 1 and 9 becomes 8. Every digit therefore produces one
                ' output character.
                If IsNumeric(character) Then
                    ' 9 becomes 8, 8 becomes 1, other digits are increased by one
                    seedA = Val(character)
                    If (seedA = 9) Then
                        seedA = 8
                    Else
                        If (seedA = 8) Then
                            seedA = 1
                        Else
                            seedA = seedA + 1
                        End If
                    End If
                    ' operatorcharacter is a Char, so the one-digit string is narrowed to its only
                    ' character. Both branches therefore append exactly one digit per input
                    ' character.
                    operatorcharacter = seedA.ToString()
                Else
                    ' Only A to H have their own digits. Every other character, including letters
                    ' after H and any punctuation, falls to Case Else and becomes 9. Lower-case
                    ' letters never reach this point because of the ToUpper above.
                    Select Case character
                        Case "A"
                            counterA = 6
                        Case "B"
                            counterA = 7
                        Case "C"
                            counterA = 4
                        Case "D"
                            counterA = 3
                        Case "E"
                            counterA = 5
                        Case "F"
                            counterA = 1
                        Case "G"
                            counterA = 2
                        Case "H"
                            counterA = 8
                        Case Else
                            counterA = 9
                    End Select
                    operatorcharacter = counterA.ToString()
                End If

                newstring = newstring + operatorcharacter
            Next

            Dim count As Integer
            ' counter was incremented once per character, so count is the length of the processor
            ' ID string.
            count = counter

            ' 16 characters will be returned only.
            If (count > 16) Then
                ' With more than 16 characters, only the mapped digits of the first 16 are kept.
                newstring = newstring.Substring(0, 16)
            Else
                ' Exactly 16 characters takes this branch too, and cutting back to 16 leaves those
                ' digits unchanged. An ID shorter than 4 characters gives fewer than 16 digits
                ' even after the 12 appended ones, so Substring throws and the Catch below reports
                ' it.
                newstring = newstring + "426974231472"
                newstring = newstring.Substring(0, 16)
            End If

            ' The licence check later in this method compares the 16 digits decoded from the key
            ' file against this value.
            briraRa_Lic_Customer_uniqueID = newstring
        Catch ex As Exception
            MsgBox("Unable to Generate your Custom ID. Please contact briraRa Services s.r.o")
        End Try

        ' Current date as DDMMYYYY.
        Try
            ' Format with an empty format string gives the plain number, so the year has four
            ' digits. The month and day can have one or two digits, which is why each is counted
            ' and padded below.
            Dim briraRa_CSY As String = Format(Date.Now.Year, "")
            Dim briraRa_CSM As String = Format(Date.Now.Month, "")
            ' The loop only counts characters, so briraRa_CSDcount equals the length of the month
            ' string. A count of 1 means a single-digit month that needs a leading zero.
            Dim briraRa_CSDcount As Integer = 0
            For Each character As Char In briraRa_CSM
                briraRa_CSDcount += 1
            Next
            If briraRa_CSDcount = 1 Then
                briraRa_CSM = "0" + briraRa_CSM
            End If

            ' The day is padded in the same way, so day 5 becomes "05". This keeps every part at a
            ' fixed width for the string comparisons in the licence check.
            Dim briraRa_CSD As String = Format(Date.Now.Day, "").ToString
            Dim briraRa_CSDcount2 As Integer = 0
            For Each character As Char In briraRa_CSD
                briraRa_CSDcount2 += 1
            Next
            If briraRa_CSDcount2 = 1 Then
                briraRa_CSD = "0" + briraRa_CSD
            End If

            ' The order is day, month, year. The slices at the licence check read characters 0-1,
            ' 2-3 and 4-7 of this string, so changing the order here breaks that comparison.
            Dim briraRa_CurrentDateText As String = briraRa_CSD + briraRa_CSM + briraRa_CSY

            ' If this block throws, briraRa_CurrentSystemTime keeps its previous value and nothing
            ' is reported, because the Catch is empty.
            briraRa_CurrentSystemTime = briraRa_CurrentDateText
        Catch ex As Exception

        End Try

        ' Failures while locating or reading the file end in the outer Catch, which does not set
        ' briraRa_Addin_Locker.
        Try
            ' The licence key file is expected next to the add-in assembly.
            Dim assemblyABC As [Assembly] = [Assembly].GetExecutingAssembly()
            ' CodeBase is a file URI, so it uses forward slashes and starts with the scheme
            ' prefix. The file APIs used below accept forward slashes.
            Dim briraRa_CusXmlCodeBase As String = assemblyABC.CodeBase
            ' Remove "file:///" and the assembly file name from the code base.
            Dim iXPath As String = briraRa_CusXmlCodeBase
            iXPath = iXPath.Remove(0, 8)
            ' The assembly's file name with its extension is cut, leaving its folder. The trailing
            ' slash stays, so file names can be appended directly.
            iXPath = iXPath.Substring(0, iXPath.Length - System.IO.Path.GetFileName(iXPath).Length)
            ' briraRa_AddinLicKEYpath keeps the folder, with its trailing slash, for use outside
            ' this method.
            briraRa_AddinLicKEYpath = iXPath
            ' The key file has a fixed name inside that folder. The licence manager writes to this
            ' exact path through briraRa_Lic_KeyFileFULLfilenName.
            Dim strKeyFile As String = iXPath + "briraRa_LicKEY.txt"
            briraRa_Lic_KeyFileFULLfilenName = strKeyFile
            ' Without the file the add-in is locked. briraRa_Lic_KeyFileFULLfilenName is set
            ' before this test, so the licence manager can still create the file at this path.
            If System.IO.File.Exists(strKeyFile) = True Then
                ' ReadToEnd returns the whole file. Any trailing line break becomes part of the
                ' key, and because it is not a digit, the decoding loop below throws when it
                ' reaches that character.
                Dim SR As New System.IO.StreamReader(strKeyFile)
                briraRa_Lic_LicenceKEY = SR.ReadToEnd ' This is Licence key SN
                SR.Close()
                Try
                    Dim briraRa_LicKHEX1 As String = ""
                    Try
                        Dim HARDW As String = ""
                        ' Each character of the key is decoded with a position weight i, running 1
                        ' to 8 and then repeating. Here d is the key digit, and SumiT is i − d. If
                        ' i > d the result is i − d (when d = 0 this equals i). If i < d the
                        ' result is d, and if i = d the result is 0. For example, digit 1 at
                        ' position 3 gives 2, digit 5 at position 2 gives 5, and digit 4 at
                        ' position 4 gives 0.
                        Dim Check As String = briraRa_Lic_LicenceKEY
                        Dim StringIterator As Integer = 0
                        Dim briraRa_LicK2T3 As Integer = 0
                        Dim SumiT As Integer = 0
                        ' Decode each character of the key.
                        For Each entity As String In Check
                            ' The weight cycles 1 to 8, so the 9th key character is decoded with
                            ' weight 1 again.
                            If StringIterator = 8 Then StringIterator = 0
                            StringIterator = StringIterator + 1
                            ' entity is a one-character String. Subtracting it from an Integer
                            ' converts it to a number, so any character that is not a digit throws
                            ' here and ends the loop in the Catch below.
                            SumiT = (StringIterator - entity)

                            If SumiT > 0 And entity = 0 Then
                                briraRa_LicK2T3 = StringIterator
                            End If
                            If SumiT > 0 And entity <> 0 Then
                                briraRa_LicK2T3 = SumiT
                            End If
                            If SumiT < 0 Then
                                briraRa_LicK2T3 = entity
                            End If
                            If SumiT = 0 Then
                                briraRa_LicK2T3 = 0
                            End If
                            ' Digit 9 always yields 9, because at any weight from 1 to 8 it falls
                            ' into the SumiT < 0 case.
                            If entity = 0 Or entity = 9 Then
                                If entity <> 0 Then
                                    briraRa_LicK2T3 = 9
                                End If
                            End If
                            ' Every result lies between 0 and 9, so each key character adds
                            ' exactly one digit and briraRa_LicKHEX1 has the same length as the
                            ' key. After an early throw, briraRa_LicKHEX1 holds only the digits
                            ' decoded before it.
                            HARDW = HARDW & briraRa_LicK2T3.ToString
                            briraRa_LicKHEX1 = HARDW
                        Next
                    Catch
                        MsgBox("There is an Error in the first sequence")
                    End Try

                    Dim briraRa_LicKEYstring As String = briraRa_LicKHEX1
                    Dim briraRa_LicKEYlength As Integer = 0
                    For Each character As Char In briraRa_LicKEYstring
                        briraRa_LicKEYlength += 1
                    Next

                    ' The slices below expect at least 32 decoded digits. A shorter string makes
                    ' Substring throw, which ends in the Catch near the end of this block: the
                    ' add-in is locked and the invalid-key message is shown.
                    Dim briraRa_SV1 As String = briraRa_LicKEYstring.Substring(0, 3)
                    Dim briraRa_SV2 As String = briraRa_LicKEYstring.Substring(3, 1)
                    Dim briraRa_SV3 As String = briraRa_LicKEYstring.Substring(4, 3)
                    Dim briraRa_SV4 As String = briraRa_LicKEYstring.Substring(7, 1)
                    Dim briraRa_SV5 As String = briraRa_LicKEYstring.Substring(8, 2)
                    Dim briraRa_SV6 As String = briraRa_LicKEYstring.Substring(10, 2)
                    Dim briraRa_SV7 As String = briraRa_LicKEYstring.Substring(12, 3)
                    Dim briraRa_SV8 As String = briraRa_LicKEYstring.Substring(15, 1)
                    Dim briraRa_SV9 As String = briraRa_LicKEYstring.Substring(16, 1)
                    Dim briraRa_SV10 As String = briraRa_LicKEYstring.Substring(17, 1)
                    Dim briraRa_SV11 As String = briraRa_LicKEYstring.Substring(18, 1)
                    Dim briraRa_SV12 As String = briraRa_LicKEYstring.Substring(19, 2)
                    Dim briraRa_SV13 As String = briraRa_LicKEYstring.Substring(21, 3)
                    ' Decoded characters 25 to 32 (1-based) hold the expiry date in DDMMYYYY form.
                    Dim briraRa_SV14 As String = briraRa_LicKEYstring.Substring(24, 8)
                    ' briraRa_Lic_expiration is DD.MM.YYYY and is only shown by the licence
                    ' manager. It is set before any check passes, so it also holds the date of a
                    ' key that later fails.
                    briraRa_Lic_expiration = briraRa_SV14.Substring(0, 2) + "." + briraRa_SV14.Substring(2, 2) + "." + briraRa_SV14.Substring(4, 4) 'user notification

                    Dim briraRa_SV_UID_KEY As String
                    Dim briraRa_SV_LicKey_Date As String
                    Dim briraRa_SV_LicKey_Date_formateX As String
                    Dim briraRa_SV_LicKey_Date_formateY As String

                    ' The even-numbered slices take the 1-based positions 4, 8, 11, 12, 16, 18, 20
                    ' and 21. These are the same eight positions the loop below pulls out.
                    ' Together they form a second copy of the date, which must equal the plain
                    ' copy at positions 25 to 32.
                    briraRa_SV_UID_KEY = briraRa_SV2 + briraRa_SV4 + briraRa_SV6 + briraRa_SV8 + briraRa_SV10 + briraRa_SV12     'adds day month and year
                    briraRa_SV_LicKey_Date_formateX = briraRa_SV_UID_KEY
                    briraRa_SV_LicKey_Date_formateY = briraRa_SV_UID_KEY
                    ' The odd-numbered slices cover the remaining 16 positions before 25. The
                    ' split loop below collects those same positions again, in the same order, as
                    ' the first 16 characters of tLKWOSNLIST.
                    briraRa_SV_LicKey_Date = briraRa_SV1 + briraRa_SV3 + briraRa_SV5 + briraRa_SV7 + briraRa_SV9 + briraRa_SV11 + briraRa_SV13

                    Dim tLKEBFULL As String = briraRa_LicKEYstring
                    Dim tLKWOSNLIST As String = ""
                    Dim tCharacters1count As Integer = 0
                    Dim tCharacters1vars As Integer = 0
                    Dim tCharacters1nums As Integer = 0
                    Dim tLKPTSECTIONlen As Integer = 0
                    Dim tiFxLicPart1hex As String = ""
                    Dim tiFxLicPart2hex As String = ""
                    Dim tiFxLicPart3Sumhex As String = ""

                    ' Separate the date characters from the ID characters.
                    For Each tChar As Char In tLKEBFULL
                        ' The 1-based positions listed here go to the date copy, and the other 24
                        ' characters go to tLKWOSNLIST. For a 32-digit key, its characters 1 to 16
                        ' are the ID part and characters 17 to 24 are the plain date.
                        tLKPTSECTIONlen = tLKPTSECTIONlen + 1
                        If tLKPTSECTIONlen = 4 Or tLKPTSECTIONlen = 8 Or tLKPTSECTIONlen = 11 Or tLKPTSECTIONlen = 12 Or tLKPTSECTIONlen = 16 Or tLKPTSECTIONlen = 18 Or tLKPTSECTIONlen = 20 Or tLKPTSECTIONlen = 21 Then
                            briraRa_SV_LicKey_Date_formateX = briraRa_SV_LicKey_Date_formateX & tChar
                        Else
                            tLKWOSNLIST = tLKWOSNLIST & tChar
                        End If
                    Next
                    ' Any length other than 32 shows the message, but the method keeps going. A
                    ' longer key is still checked using its first 32 digits.
                    If tLKPTSECTIONlen <> 32 Then
                        MsgBox("ERROR > INVALID LICENCE KEY.")
                    End If
                    ' This takes characters 9 to 16 of tLKWOSNLIST, which is the second half of
                    ' the ID part. It throws if fewer than 16 characters were collected.
                    Dim tLKSECTION2 As String = tLKWOSNLIST.Substring(8, 8)

                    Try
                        ' The first eight ID digits, which are already decoded, are run through
                        ' the same position-weight rule a second time with weights 1 to 8.
                        For Each entity As String In tLKWOSNLIST
                            tCharacters1count = tCharacters1count + 1
                            tCharacters1vars = (tCharacters1count - entity)

                            If tCharacters1vars > 0 And entity = 0 Then
                                tCharacters1nums = tCharacters1count
                            End If
                            If tCharacters1vars > 0 And entity <> 0 Then
                                tCharacters1nums = tCharacters1vars
                            End If
                            If tCharacters1vars < 0 Then
                                tCharacters1nums = entity
                            End If
                            If tCharacters1vars = 0 Then
                                tCharacters1nums = 0
                            End If
                            If entity = 0 Or entity = 9 Then
                                If entity <> 0 Then
                                    tCharacters1nums = 9
                                End If
                            End If
                            tiFxLicPart1hex = tiFxLicPart1hex & tCharacters1nums.ToString

                            ' The loop stops after eight characters, so the weights here never
                            ' pass 8, which matches the cycling weight used in the first decoding.
                            If tCharacters1count = 8 Then Exit For
                        Next
                    Catch
                        MsgBox("There is an Error in the first sequence")
                    End Try
                    Try
                        ' The counters are reset so the second eight ID digits are decoded with
                        ' weights that start again at 1.
                        tCharacters1count = 0
                        tCharacters1vars = 0
                        tCharacters1nums = 0
                        For Each entity As String In tLKSECTION2
                            tCharacters1count = tCharacters1count + 1
                            tCharacters1vars = (tCharacters1count - entity)
                            If tCharacters1vars > 0 And entity = 0 Then
                                tCharacters1nums = tCharacters1count
                            End If
                            If tCharacters1vars > 0 And entity <> 0 Then
                                tCharacters1nums = tCharacters1vars
                            End If
                            If tCharacters1vars < 0 Then
                                tCharacters1nums = entity
                            End If
                            If tCharacters1vars = 0 Then
                                tCharacters1nums = 0
                            End If
                            If entity = 0 Or entity = 9 Then
                                If entity <> 0 Then
                                    tCharacters1nums = 9
                                End If
                            End If
                            tiFxLicPart2hex = tiFxLicPart2hex & tCharacters1nums.ToString
                            If tCharacters1count = 8 Then Exit For
                        Next
                    Catch
                        MsgBox("There is an Error in the second sequence")
                    End Try
                    ' Two groups of eight digits give a 16-digit value, the same length as
                    ' briraRa_Lic_Customer_uniqueID.
                    tiFxLicPart3Sumhex = tiFxLicPart1hex + tiFxLicPart2hex
                    Dim briraRaLic1SnumX As String = tiFxLicPart3Sumhex

                    ' Licence check
                    Try
                        ' Both tests must pass: the twice-decoded ID must match the customer ID,
                        ' and the plain date at positions 25 to 32 must equal the date copy taken
                        ' from the scattered positions. Because And evaluates both sides, a
                        ' Substring failure here is caught below.
                        If briraRaLic1SnumX = briraRa_Lic_Customer_uniqueID And briraRa_LicKEYstring.Substring(24, 8) = briraRa_SV_LicKey_Date_formateY Then

                            Dim briraRaLicencedUntil As String
                            Dim briraRaCurrentSystemTime As String

                            ' The expiry date is in DDMMYYYY layout, so the day, month and year
                            ' are sliced from fixed offsets below.
                            briraRaLicencedUntil = briraRa_SV_LicKey_Date_formateY
                            briraRaCurrentSystemTime = briraRa_CurrentSystemTime

                            Dim briraRaLicencedUntilX As String
                            Dim briraRaLicencedUntilY As String
                            Dim briraRaLicencedUntilZ As String

                            briraRaLicencedUntilX = briraRaLicencedUntil.Substring(0, 2)
                            briraRaLicencedUntilY = briraRaLicencedUntil.Substring(2, 2)
                            briraRaLicencedUntilZ = briraRaLicencedUntil.Substring(4, 4)

                            ' These slices rely on the DDMMYYYY layout built for
                            ' briraRa_CurrentSystemTime.
                            Dim briraRaCurrentDay As String = briraRaCurrentSystemTime.Substring(0, 2)
                            Dim briraRaCurrentMonth As String = briraRaCurrentSystemTime.Substring(2, 2)
                            Dim briraRaCurrentYear As String = briraRaCurrentSystemTime.Substring(4, 4)

                            Dim briraRaLicencedValidity As String

                            ' These are String comparisons, and equal-length digit strings order
                            ' the same way as their numbers, so "09" < "10". Day and month values
                            ' were padded to two digits, which keeps every compared pair the same
                            ' length. The year is compared first, then the month, then the day.
                            briraRaLicencedValidity = "Validation_NOT_OK"
                            ' compare year, month and day
                            If briraRaLicencedUntilZ > briraRaCurrentYear Then
                                briraRaLicencedValidity = "Validation_OK"
                            Else
                                If briraRaLicencedUntilZ = briraRaCurrentYear Then
                                    If briraRaLicencedUntilY > briraRaCurrentMonth Then
                                        briraRaLicencedValidity = "Validation_OK"
                                    Else
                                        If briraRaCurrentMonth = briraRaLicencedUntilY Then
                                            If briraRaLicencedUntilX > briraRaCurrentDay Then
                                                briraRaLicencedValidity = "Validation_OK"
                                            Else
                                                If briraRaLicencedUntilX = briraRaCurrentDay Then
                                                    ' The expiry day itself still counts as valid.
                                                    briraRaLicencedValidity = "Validation_OK"
                                                Else
                                                    briraRaLicencedValidity = "Validation_NOT_OK"
                                                End If
                                            End If
                                        Else
                                            briraRaLicencedValidity = "Validation_NOT_OK"
                                        End If
                                    End If
                                Else
                                    briraRaLicencedValidity = "Validation_NOT_OK"
                                End If
                            End If

                            ' The commands test briraRa_Addin_Locker. briraRa_Lic_validation
                            ' only decides the licence manager's message.
                            If tiFxLicPart3Sumhex = briraRa_Lic_Customer_uniqueID And briraRaLicencedValidity = "Validation_OK" Then
                                ' The add-in is unlocked only here, after the ID match and a date
                                ' that is not yet past.
                                briraRa_Lic_validation = True
                                briraRa_Addin_Locker = False
                            Else
                                briraRa_Lic_validation = False
                                briraRa_Addin_Locker = True
                            End If
                        Else
                            ' Either the ID does not match or the two date copies differ. The user
                            ' only sees "Validation error".
                            MsgBox("Validation error")
                            briraRa_Lic_validation = False
                            briraRa_Addin_Locker = True
                        End If
                    Catch ex As Exception
                        ' A throw during the comparison locks the add-in, just like a failed
                        ' check.
                        MsgBox("ERROR 000 > UNABLE TO VALIDATE LICENCE KEY")
                        briraRa_Lic_validation = False
                        briraRa_Addin_Locker = True
                    End Try
                Catch ex As Exception
                    ' This also catches the Substring failures from a short or non-numeric key.
                    briraRa_Addin_Locker = True
                    MsgBox("ERROR > INVALID LICENCE KEY.")
                End Try
            Else
                ' Without a key file the add-in is locked, and briraRa_Lic_validation is not set
                ' by this branch.
                MsgBox("The LicKEY Has NOT been found")
                briraRa_Addin_Locker = True
            End If
        Catch ex As Exception
            ' This is reached when the folder or the key file cannot be resolved or read.
            MsgBox("Unable to get directory of the .dll file...")
        End Try

    End Sub

    ''' <summary>
    ''' Called by Inventor on unload. It drops every field that holds Inventor objects, clears the
    ''' application reference, and then forces a garbage collection followed by a wait for
    ''' finalizers. That pair is the usual way to let the runtime release its COM wrappers before
    ''' Inventor continues.
    ''' </summary>
    Public Sub Deactivate() Implements Inventor.ApplicationAddInServer.Deactivate

        ' This method is called by Inventor when the AddIn is unloaded.
        ' The AddIn will be unloaded either manually by the user or
        ' when the Inventor session is terminated

        ' Release objects. Setting a WithEvents field to Nothing also detaches its handlers, and
        ' the mini toolbar is let go as when it is cancelled.
        m_helpButton = Nothing
        m_interfaceButton = Nothing
        m_licensingButton = Nothing
        m_automateButton = Nothing
        m_copyDesignButton = Nothing
        M_miniToolbar_OnCancel()
        m_uiEvents = Nothing
        g_inventorApplication = Nothing

        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
    End Sub

    ' This property is provided to allow the AddIn to expose an API 
    ' of its own to other programs. Typically, this  would be done by
    ' implementing the AddIn's API interface in a class and returning 
    ' that class object through this property.

    Public ReadOnly Property Automation() As Object Implements Inventor.ApplicationAddInServer.Automation
        Get
            Return Nothing
        End Get
    End Property

    ' Note:this method is now obsolete, you should use the 
    ' ControlDefinition functionality for implementing commands.
    Public Sub ExecuteCommand(ByVal commandID As Integer) Implements Inventor.ApplicationAddInServer.ExecuteCommand

    End Sub

#End Region

    ' Sub where the user interface is created.
    Private Sub AddToUserInterface()

        ' The ribbons are looked up by their internal names. ZeroDoc is the ribbon Inventor shows
        ' when no document is open, Assembly is shown for assemblies, and Part for parts.
        Dim aAssyRibbon As Inventor.Ribbon = g_inventorApplication.UserInterfaceManager.Ribbons.Item("Assembly")
        Dim aZeroRibbon As Inventor.Ribbon = g_inventorApplication.UserInterfaceManager.Ribbons.Item("ZeroDoc")
        Dim aPartRibbon As Inventor.Ribbon = g_inventorApplication.UserInterfaceManager.Ribbons.Item("Part")
        Dim aAssyRibbonTab As Inventor.RibbonTab = aAssyRibbon.RibbonTabs.Item("id_TabTools")
        Dim aPartRibbonTab As Inventor.RibbonTab = aPartRibbon.RibbonTabs.Item("id_TabTools")
        Dim aZeroRibbonTab As Inventor.RibbonTab = aZeroRibbon.RibbonTabs.Item("id_TabTools")
        ' Each panel gets its own internal name on the Tools tab of its ribbon. The Part panel is
        ' created but receives no buttons in this method.
        Dim aRibbonPanel As Inventor.RibbonPanel = aAssyRibbonTab.RibbonPanels.Add("briraRa Services", "briraRa_ServRIBBON", AddInClientID(), "", False)
        Dim aRibbonPanel2 As Inventor.RibbonPanel = aZeroRibbonTab.RibbonPanels.Add("briraRa Services CD", "briraRa_ServRIBBONCD", AddInClientID(), "", False)
        Dim aRibbonPanel3 As Inventor.RibbonPanel = aPartRibbonTab.RibbonPanels.Add("briraRa Serv PT", "briraRa_ServRINPrt", AddInClientID(), "", False)
        ' The arguments are: the definition, no large icon, show text, no target control, and do
        ' not insert before a target. So each button goes after the previous one, in the order of
        ' these calls.
        aRibbonPanel.CommandControls.AddButton(m_interfaceButton, False, True, "", False)
        aRibbonPanel.CommandControls.AddButton(m_licensingButton, False, True, "", False)
        aRibbonPanel.CommandControls.AddButton(m_helpButton, False, True, "", False)
        ' One definition can back controls on several panels. Licensing and Help appear on both
        ' the Assembly and ZeroDoc panels and raise the same OnExecute handler from either.
        aRibbonPanel2.CommandControls.AddButton(m_copyDesignButton, False, True, "", False)
        aRibbonPanel2.CommandControls.AddButton(m_licensingButton, False, True, "", False)
        aRibbonPanel2.CommandControls.AddButton(m_helpButton, False, True, "", False)
    End Sub

    ''' <summary>
    ''' Inventor raises this after a ribbon reset, which removes added panels. Re-running
    ''' AddToUserInterface is what brings the panels back.
    ''' </summary>
    Private Sub m_uiEvents_OnResetRibbonInterface(ByVal Context As Inventor.NameValueMap) Handles m_uiEvents.OnResetRibbonInterface
        'Add the UI again
        AddToUserInterface()
    End Sub

    ''' <summary>
    ''' Works on the active part. It switches to monochrome display, then builds fixed work points
    ''' at the eight corners of the range box, the six faces as work planes, three centre axes and
    ''' three centre planes. For each model parameter whose value equals the X extent, it tests
    ''' every sketch line, drives that parameter through a new user parameter set to twice the
    ''' extent, and adds offset planes on the side that moved. Finally it restores shaded display
    ''' and starts the iLogic add-form command. Any document that is not a part fails the cast below
    ''' and ends in the outer Catch.
    ''' </summary>
    Private Sub m_automateButton_OnExecute(ByVal Context As Inventor.NameValueMap) Handles m_automateButton.OnExecute

        Try
            Dim oApp As Inventor.Application = g_inventorApplication

            Dim oCommandM As ControlDefinition
            ' Commands are run by their internal names through Execute2(True), which waits for the
            ' command to be processed before returning.
            oCommandM = oApp.CommandManager.ControlDefinitions.Item("AppMonochromeDisplayCmd")
            oCommandM.Execute2(True)

            ' The UI thread is blocked for two seconds after the display change.
            System.Threading.Thread.Sleep(2000)

            Dim oPartDoc2 As PartDocument
            ' Assigning ActiveDocument to a PartDocument throws for assemblies and drawings, which
            ' ends in the final Catch with the "Error" message.
            oPartDoc2 = oApp.ActiveDocument
            Dim oPartCompDef2 As PartComponentDefinition
            oPartCompDef2 = oPartDoc2.ComponentDefinition

            ' Range box coordinates are in Inventor's internal length unit, centimetres.
            Dim minX As Double
            Dim maxX As Double
            Dim minY As Double
            Dim maxY As Double
            Dim minZ As Double
            Dim maxZ As Double

            'Get the model extents.
            minX = oPartCompDef2.RangeBox.MinPoint.X
            maxX = oPartCompDef2.RangeBox.MaxPoint.X
            minY = oPartCompDef2.RangeBox.MinPoint.Y
            maxY = oPartCompDef2.RangeBox.MaxPoint.Y
            minZ = oPartCompDef2.RangeBox.MinPoint.Z
            maxZ = oPartCompDef2.RangeBox.MaxPoint.Z

            ' Each name gives X, Y, Z in that order, with N meaning the minimum and X the maximum.
            ' For example, wp_NXX is at (minX, maxY, maxZ). All eight are created fixed and
            ' hidden.
            Dim wp_NNN As WorkPoint
            Dim wp_NNX As WorkPoint
            Dim wp_NXX As WorkPoint
            Dim wp_NXN As WorkPoint
            Dim wp_XXX As WorkPoint
            Dim wp_XXN As WorkPoint
            Dim wp_XNN As WorkPoint
            Dim wp_XNX As WorkPoint

            ' Corner points of the range box
            wp_NNN = oPartCompDef2.WorkPoints.AddFixed(oApp.TransientGeometry.CreatePoint(minX, minY, minZ), False)
            wp_NNN.Name = "briraRa_NNN"
            wp_NNN.Visible = False

            wp_NNX = oPartCompDef2.WorkPoints.AddFixed(oApp.TransientGeometry.CreatePoint(minX, minY, maxZ), False)
            wp_NNX.Name = "briraRa_NNX"
            wp_NNX.Visible = False

            wp_NXX = oPartCompDef2.WorkPoints.AddFixed(oApp.TransientGeometry.CreatePoint(minX, maxY, maxZ), False)
            wp_NXX.Name = "briraRa_NXX"
            wp_NXX.Visible = False

            wp_NXN = oPartCompDef2.WorkPoints.AddFixed(oApp.TransientGeometry.CreatePoint(minX, maxY, minZ), False)
            wp_NXN.Name = "briraRa_NXN"
            wp_NXN.Visible = False

            wp_XXX = oPartCompDef2.WorkPoints.AddFixed(oApp.TransientGeometry.CreatePoint(maxX, maxY, maxZ), False)
            wp_XXX.Name = "briraRa_XXX"
            wp_XXX.Visible = False

            wp_XXN = oPartCompDef2.WorkPoints.AddFixed(oApp.TransientGeometry.CreatePoint(maxX, maxY, minZ), False)
            wp_XXN.Name = "briraRa_XXN"
            wp_XXN.Visible = False

            wp_XNN = oPartCompDef2.WorkPoints.AddFixed(oApp.TransientGeometry.CreatePoint(maxX, minY, minZ), False)
            wp_XNN.Name = "briraRa_XNN"
            wp_XNN.Visible = False

            wp_XNX = oPartCompDef2.WorkPoints.AddFixed(oApp.TransientGeometry.CreatePoint(maxX, minY, maxZ), False)
            wp_XNX.Name = "briraRa_XNX"
            wp_XNX.Visible = False

            Dim WP_Front As WorkPlane
            Dim WP_Right As WorkPlane
            Dim WP_Top As WorkPlane
            Dim WP_Back As WorkPlane
            Dim WP_Left As WorkPlane
            Dim WP_Bottom As WorkPlane
            Dim WP_XXX_NNN_XNX As WorkPlane
            Dim WP_NXX_XNN_NNX As WorkPlane
            Dim WP_XXX_XNN_NNN As WorkPlane
            Dim WP_XNX_XXN_NNX As WorkPlane
            Dim WP_XXX_NNX_NNN As WorkPlane
            Dim WP_XNX_XNN_NXN As WorkPlane

            Dim WA_Ax_Top_Bottom As WorkAxis
            Dim WA_Ax_Right_Left As WorkAxis
            Dim WA_Ax_Front_Back As WorkAxis

            Dim WP_PlXY As WorkPlane
            Dim WP_PlXZ As WorkPlane
            Dim WP_PlYZ As WorkPlane

            ' Faces of the range box
            WP_Front = oPartCompDef2.WorkPlanes.AddByThreePoints(wp_NNX, wp_XNX, wp_XXX)
            ' Each face plane is defined by three corners that share one coordinate. Front is z =
            ' maxZ, Right is x = maxX, Top is y = maxY, Back is z = minZ, Left is x = minX and
            ' Bottom is y = minY.
            WP_Front.Name = "briraRa_Front"

            WP_Right = oPartCompDef2.WorkPlanes.AddByThreePoints(wp_XNN, wp_XNX, wp_XXX)
            WP_Right.Name = "briraRa_Right"

            WP_Top = oPartCompDef2.WorkPlanes.AddByThreePoints(wp_NXN, wp_XXN, wp_XXX)
            WP_Top.Name = "briraRa_Top"

            WP_Back = oPartCompDef2.WorkPlanes.AddByThreePoints(wp_NXN, wp_XXN, wp_NNN)
            WP_Back.Name = "briraRa_Back"

            WP_Left = oPartCompDef2.WorkPlanes.AddByThreePoints(wp_NXN, wp_NXX, wp_NNN)
            WP_Left.Name = "briraRa_Left"

            WP_Bottom = oPartCompDef2.WorkPlanes.AddByThreePoints(wp_NNX, wp_XNX, wp_NNN)
            WP_Bottom.Name = "briraRa_Bottom"

            ' Diagonal planes defining the centre axes
            WP_XXX_NNN_XNX = oPartCompDef2.WorkPlanes.AddByThreePoints(wp_XXX, wp_NNN, wp_XNX)
            ' In box coordinates scaled from 0 to 1, this plane is u = w and the next one is u + w
            ' = 1. They intersect along u = w = ½, which is the line through the box centre
            ' parallel to Y.
            WP_XXX_NNN_XNX.Name = "briraRa_XXX_NNN_XNX"
            WP_XXX_NNN_XNX.Visible = False

            WP_NXX_XNN_NNX = oPartCompDef2.WorkPlanes.AddByThreePoints(wp_NXX, wp_XNN, wp_NNX)
            WP_NXX_XNN_NNX.Name = "briraRa_NXX_XNN_NNX"
            WP_NXX_XNN_NNX.Visible = False

            WA_Ax_Top_Bottom = oPartCompDef2.WorkAxes.AddByTwoPlanes(WP_XXX_NNN_XNX, WP_NXX_XNN_NNX)
            WA_Ax_Top_Bottom.Name = "briraRa_Y_AXES_TopBottom"

            ' Using the same scaled coordinates, the two planes here are v = w and v + w = 1.
            ' Their intersection, v = w = ½, is the centre line parallel to X.
            WP_XXX_XNN_NNN = oPartCompDef2.WorkPlanes.AddByThreePoints(wp_XXX, wp_XNN, wp_NNN)
            WP_XXX_XNN_NNN.Name = "briraRa_XXX_XNN_NNN"
            WP_XXX_XNN_NNN.Visible = False

            WP_XNX_XXN_NNX = oPartCompDef2.WorkPlanes.AddByThreePoints(wp_XNX, wp_XXN, wp_NNX)
            WP_XNX_XXN_NNX.Name = "briraRa_XNX_XXN_NNX"
            WP_XNX_XXN_NNX.Visible = False

            WA_Ax_Right_Left = oPartCompDef2.WorkAxes.AddByTwoPlanes(WP_XXX_XNN_NNN, WP_XNX_XXN_NNX)
            WA_Ax_Right_Left.Name = "briraRa_X_AXES_LeftRight"

            ' Here the planes are u = v and u + v = 1. Their intersection, u = v = ½, is the
            ' centre line parallel to Z.
            WP_XXX_NNX_NNN = oPartCompDef2.WorkPlanes.AddByThreePoints(wp_XXX, wp_NNX, wp_NNN)
            WP_XXX_NNX_NNN.Name = "briraRa_XXX_NNX_NNN"
            WP_XXX_NNX_NNN.Visible = False

            WP_XNX_XNN_NXN = oPartCompDef2.WorkPlanes.AddByThreePoints(wp_XNX, wp_XNN, wp_NXN)
            WP_XNX_XNN_NXN.Name = "briraRa_XNX_XNN_NXN"
            WP_XNX_XNN_NXN.Visible = False

            WA_Ax_Front_Back = oPartCompDef2.WorkAxes.AddByTwoPlanes(WP_XXX_NNX_NNN, WP_XNX_XNN_NXN)
            WA_Ax_Front_Back.Name = "briraRa_Z_AXES_FrontBack"

            ' Centre planes
            WP_PlXY = oPartCompDef2.WorkPlanes.AddByTwoLines(WA_Ax_Right_Left, WA_Ax_Top_Bottom)
            ' Each centre plane passes through two of the centre axes, so all three planes meet at
            ' the middle of the range box.
            WP_PlXY.Name = "briraRa_XY_Plane"
            WP_PlXZ = oPartCompDef2.WorkPlanes.AddByTwoLines(WA_Ax_Right_Left, WA_Ax_Front_Back)
            WP_PlXZ.Name = "briraRa_XZ_Plane"
            WP_PlYZ = oPartCompDef2.WorkPlanes.AddByTwoLines(WA_Ax_Top_Bottom, WA_Ax_Front_Back)
            WP_PlYZ.Name = "briraRa_YZ_Plane"

            Dim valueXYXZ As Double
            Dim valueXYYZ As Double
            Dim valueYZXZ As Double

            ' Corner NNX is shared by all three distances. To XNX it gives the X extent, to NXX
            ' the Y extent, and to NNN the Z extent. Only the X extent is used below.
            valueXYXZ = wp_NNX.Point.DistanceTo(wp_XNX.Point)
            valueXYYZ = wp_NNX.Point.DistanceTo(wp_NXX.Point)
            valueYZXZ = wp_NNX.Point.DistanceTo(wp_NNN.Point)

            Dim p As Parameter
            Dim countsketch As Integer
            Dim paramcountX As Integer = 0
            ' A model parameter is matched only when the string form of its value equals the
            ' string form of the X extent. The match is therefore exact: 10 does not match
            ' 10.0000001.
            For Each p In oPartCompDef2.Parameters.ModelParameters()

                Dim sk As Sketch
                paramcountX = paramcountX + 1

                ' A message box appears for every model parameter, and more appear for each sketch
                ' and line, so the loop waits for the user at each step.
                MsgBox("starting model parameter count, param value = " & p.ModelValue)
                If p.ModelValue.ToString() = valueXYXZ.ToString() Then
                    MsgBox("I found it > " & p.ModelValue & " should be the same as " & valueXYXZ)

                    countsketch = 0
                    For Each sk In oPartCompDef2.Sketches
                        MsgBox("for each sketch")
                        countsketch = countsketch + 1
                        Dim countline As Integer = 0

                        Dim sl As SketchLine
                        For Each sl In sk.SketchLines
                            MsgBox("for each Line")
                            countline = countline + 1
                            Dim wpName As String = sk.Name + countline.ToString

                            Dim WP_Sketch As WorkPlane
                            Try
                                ' This is a plane through the sketch line at an angle of 90 to the
                                ' Left face, with the angle given as an expression string. A line
                                ' that cannot take such a plane throws, and the empty Catch below
                                ' skips it.
                                WP_Sketch = oPartCompDef2.WorkPlanes.AddByLinePlaneAndAngle(sl, WP_Left, "90") 'at 90 degrees
                                WP_Sketch.Name = wpName
                                MsgBox("Is it parallel?")
                                ' A plane not parallel to the Right face is kept, named after the
                                ' sketch plus the line's number within that sketch. A parallel
                                ' plane is deleted and starts the resize below.
                                If WP_Sketch.Plane.IsParallelTo(WP_Right.Plane) = False Then
                                    MsgBox("It is not Parallel")
                                Else
                                    MsgBox("It is Parallel")
                                    WP_Sketch.Delete()
                                    ' Create a user parameter named by a time stamp and drive the model parameter with it
                                    Dim d As Double
                                    Dim dp As Integer
                                    Dim TI As String
                                    Dim strUnits As String
                                    ' ToOADate gives a day count with a fraction, and assigning it
                                    ' to an Integer rounds it. The name is the fixed prefix, the
                                    ' day number and the parameter index. Running the same
                                    ' parameter twice in one day repeats the name, AddByValue
                                    ' throws, and the Catch skips that line.
                                    d = Now.ToOADate
                                    dp = d
                                    TI = "briraRa_PID_" & dp & paramcountX.ToString()

                                    strUnits = p.Units
                                    ' The new user parameter starts at the X extent, using the
                                    ' model parameter's units. The model parameter's expression is
                                    ' then replaced by that name, and the user parameter is set to
                                    ' double the extent, so the model grows along X.
                                    oPartCompDef2.Parameters.UserParameters.AddByValue(TI, valueXYXZ, strUnits)
                                    p.Expression = TI
                                    oPartCompDef2.Parameters.UserParameters.Item(TI).Value = 2 * valueXYXZ

                                    ' Update, Rebuild and a two-second wait come before the range
                                    ' box is read again, so the new extents reflect the doubled
                                    ' parameter.
                                    oPartDoc2.Update()
                                    oPartDoc2.Rebuild()
                                    System.Threading.Thread.Sleep(2000)
                                    Dim minXRS As Double
                                    Dim maxXRS As Double

                                    'Get the model extents.
                                    minXRS = oPartCompDef2.RangeBox.MinPoint.X
                                    maxXRS = oPartCompDef2.RangeBox.MaxPoint.X

                                    ' Compare the extents to find the side that moved
                                    If minX.ToString = minXRS.ToString And maxX.ToString <> maxXRS.ToString Then

                                    End If
                                    ' Old and new X extents are compared as strings. If only min
                                    ' moved, the planes are offset from the Right face by TI and
                                    ' TI/2. If only max moved, they are offset from the Left face.
                                    ' If both moved, planes are placed at ±TI/2 from the YZ centre
                                    ' plane. If neither moved, no planes are added. Because the
                                    ' offsets are expressions naming TI, the planes follow later
                                    ' changes to that parameter.
                                    If minX.ToString <> minXRS.ToString And maxX.ToString = maxXRS.ToString Then
                                        Dim WP_Right_Flex As WorkPlane
                                        WP_Right_Flex = oPartCompDef2.WorkPlanes.AddByPlaneAndOffset(WP_Right, TI)
                                        WP_Right_Flex.Name = "briraRa_Right_Flex"
                                        Dim WP_YZ_Sym As WorkPlane
                                        WP_YZ_Sym = oPartCompDef2.WorkPlanes.AddByPlaneAndOffset(WP_Right, TI & "/ 2")
                                        WP_YZ_Sym.Name = "briraRa_YZ_SYM"
                                    End If
                                    If minX.ToString = minXRS.ToString And maxX.ToString <> maxXRS.ToString Then
                                        Dim WP_Left_Flex As WorkPlane
                                        WP_Left_Flex = oPartCompDef2.WorkPlanes.AddByPlaneAndOffset(WP_Left, TI)
                                        WP_Left_Flex.Name = "briraRa_Left_Flex"
                                        Dim WP_YZ_Sym As WorkPlane
                                        WP_YZ_Sym = oPartCompDef2.WorkPlanes.AddByPlaneAndOffset(WP_Left, TI & "/ 2")
                                        WP_YZ_Sym.Name = "briraRa_YZ_SYM"
                                    End If

                                    If minX.ToString <> minXRS.ToString And maxX.ToString <> maxXRS.ToString Then
                                        Dim WP_Right_Flex As WorkPlane
                                        WP_Right_Flex = oPartCompDef2.WorkPlanes.AddByPlaneAndOffset(WP_PlYZ, TI & "/ 2")
                                        WP_Right_Flex.Name = "briraRa_Right_Flex"
                                        Dim WP_Left_Flex As WorkPlane
                                        WP_Left_Flex = oPartCompDef2.WorkPlanes.AddByPlaneAndOffset(WP_PlYZ, TI & "/(-2)")
                                        WP_Left_Flex.Name = "briraRa_Left_Flex"
                                    End If
                                End If

                            Catch
                            End Try

                        Next

                    Next
                Else
                End If
            Next
            Try
            Catch ex As Exception
                MsgBox("unable to delete")
            End Try
            Try
                Dim oCommandS As ControlDefinition
                ' Shaded display is restored first, then the iLogic add-form command opens. A
                ' failure here shows its own message and does not reach the outer Catch.
                oCommandS = oApp.CommandManager.ControlDefinitions.Item("AppShadedWithEdgesDisplayCmd")
                oCommandS.Execute2(True)
                Dim oCommandU As ControlDefinition
                oCommandU = oApp.CommandManager.ControlDefinitions.Item("iLogic.AddForm")
                oCommandU.Execute2(True)
            Catch
                MsgBox("briraRa error addin user form")
            End Try
        Catch
            MsgBox("Error")
        End Try

    End Sub

    Private Sub m_helpButton_OnExecute(ByVal Context As Inventor.NameValueMap) Handles m_helpButton.OnExecute
        ' Opens the help web site
        Try
            ' The web page is opened through the shell's default handler, and any failure is
            ' silently ignored.
            System.Diagnostics.Process.Start("http://www.vendor.example/")
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Adds a visible part document from the default template, since the template argument is
    ''' empty, and closes it at once without saving. The view-move handlers call it after moving the
    ''' active view.
    ''' </summary>
    Public Sub iCreateDoc()

        ' Get the Inventor Application object.
        Dim oInvApp As Inventor.Application
        oInvApp = g_inventorApplication
        Dim oPartDoc As PartDocument
        oPartDoc = oInvApp.Documents.Add(DocumentTypeEnum.kPartDocumentObject, "", True)
        oPartDoc.Close(True)

    End Sub

    ''' <summary>
    ''' This handler runs only when briraRa_Addin_Locker is False. It removes the old mini toolbar,
    ''' builds a new one with screen updating off, moves the active view with the same arguments as
    ''' the right-top button, and then runs iCreateDoc. Screen updating is switched back on at the
    ''' end whatever happens.
    ''' </summary>
    Private Sub m_interfaceButton_OnExecute(ByVal Context As Inventor.NameValueMap) Handles m_interfaceButton.OnExecute
        If briraRa_Addin_Locker = True Then
            MsgBox("Your Licence is not valid.")
        Else
            Try
                Dim oApp As Inventor.Application
                oApp = g_inventorApplication
                ' Remove a mini toolbar left from a previous call
                Try
                    ' The delete is tried once for each open assembly document. After the first
                    ' call succeeds, the later calls throw and are swallowed. With no assembly
                    ' open, the old toolbar is not deleted here, and CreateMini_briraRaToolbar
                    ' simply replaces the field.
                    For Each oDoc As Document In oApp.Documents
                        If oDoc.DocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
                            Try
                                M_miniToolbar.Delete()
                            Catch
                            End Try
                        End If
                    Next
                Catch
                End Try
                Try
                    oApp.ScreenUpdating = False
                    CreateMini_briraRaToolbar()
                    oApp.ActiveView.Move(-10000, 10000, 0, 0)
                    oApp.ScreenUpdating = True
                Catch
                    MsgBox("briraRa Services: unable to show user interface.")
                End Try
                Try
                    oApp.ScreenUpdating = False
                    ' Screen updating is off during iCreateDoc. The Catch turns it back on after a
                    ' failure, and the line after the Try turns it on in every case.
                    iCreateDoc()
                Catch ex As Exception
                    oApp.ScreenUpdating = True
                End Try
                oApp.ScreenUpdating = True
            Catch
            End Try
        End If
    End Sub

    Private Sub m_copyDesignButton_OnExecute(ByVal Context As Inventor.NameValueMap) Handles m_copyDesignButton.OnExecute
        Try
            If briraRa_Addin_Locker = True Then

                MsgBox("Your Licence is not valid.")

            Else

                ' DisplayForm2 is reached only when the add-in is unlocked, and any exception from
                ' it shows the interface error message.
                DisplayForm2()
            End If
        Catch
            MsgBox("briraRa Services: unable to show user interface.")
        End Try

    End Sub

    ' Licence manager
    Private Sub m_licensingButton_OnExecute(ByVal Context As Inventor.NameValueMap) Handles m_licensingButton.OnExecute
        Try
            ' Both flags must agree. A missing key file sets only briraRa_Addin_Locker.
            If (briraRa_Lic_validation = True And briraRa_Addin_Locker = False) Then
                MsgBox("Ver: 20181004 Validation successful - Licence is active - Your Licence expires " + briraRa_Lic_expiration)
            Else
                ' If the processor ID could not be read, code is Nothing and ToUpper throws into
                ' the outer Catch, which shows "Error in Validation process."
                Dim code As String = briraRa_Lic_uniqueID
                Dim uppertext As String = code.ToUpper()

                Dim operatorcharacter As Char
                Dim counter As Integer = 0
                Dim counterA As Integer
                Dim newstring As String = ""
                Dim seedA As Integer
                For Each character As String In uppertext
                    counter += 1
                    If IsNumeric(character) Then
                        ' 9 becomes 8, 8 becomes 1, other digits are increased by one
                        seedA = Val(character)
                        If (seedA = 9) Then
                            seedA = 8
                        Else
                            If (seedA = 8) Then
                                seedA = 1
                            Else
                                seedA = seedA + 1
                            End If
                        End If
                        operatorcharacter = seedA.ToString()
                    Else
                        Select Case character
                            Case "A"
                                counterA = 6
                            Case "B"
                                counterA = 7
                            Case "C"
                                counterA = 4
                            Case "D"
                                counterA = 3
                            Case "E"
                                counterA = 5
                            Case "F"
                                counterA = 1
                            Case "G"
                                counterA = 2
                            Case "H"
                                counterA = 8
                            Case Else
                                counterA = 9
                        End Select
                        operatorcharacter = counterA.ToString()
                    End If

                    newstring = newstring + operatorcharacter
                Next

                Dim count As Integer
                count = counter

                ' 16 characters will be returned only.
                If (count > 16) Then
                    newstring = newstring.Substring(0, 16)
                Else
                    newstring = newstring + "426974231472"
                    newstring = newstring.Substring(0, 16)
                End If
                Dim newstring2 As String

                newstring2 = newstring
                Dim Inputmyvariable As String
                ' The input box is pre-filled with the user's ID behind a prompt label. If the
                ' user confirms without editing, that text is saved as the key. Cancel returns an
                ' empty string.
                Inputmyvariable = InputBox("The Licence is not active!" & vbCrLf &
                    "The Licence key is generated based on your unique briraRa Services ID." & vbCrLf &
                    "Your unique briraRa Services ID:  " + newstring2 + vbCrLf + "Please input your Licence key provided by briraRa Services: " & vbCrLf, "Licence Manager", "your ID > " + newstring2)

                ' This message appears before the file is written, so it also appears when the
                ' write fails.
                MsgBox("The licence key is going to be verified. Please restart the Application.", MsgBoxStyle.Information, "briraRa Services Add-in Licence Manager")

                ' Store the entered key in the licence key file
                Try
                    Dim swrite As FileStream
                    ' File.Create overwrites any existing key. An empty entry, including one from
                    ' Cancel, leaves an empty file; on the next load its decoding yields no
                    ' digits, Substring throws, and the add-in is locked. If Activate never set
                    ' the path, Create throws and the Catch reports it.
                    swrite = File.Create(briraRa_Lic_KeyFileFULLfilenName)
                    ' GetBytes never adds a byte-order mark, whatever the constructor flag, so the
                    ' file holds exactly the entered text with no line break.
                    Dim byteString As Byte() = New UTF8Encoding(True).GetBytes(Inputmyvariable)
                    swrite.Write(byteString, 0, byteString.Length)
                    swrite.Close()
                Catch
                    MsgBox("Error Failed to create Licence File.")
                End Try

            End If

        Catch
            MsgBox("Error in Validation process.")

        End Try

    End Sub

#Region "briraRa MINI_TOOLBAR"

    'Inventor events for the selection
    Dim WithEvents OInteraction As InteractionEvents
    ''' <summary>
    ''' These two are created fresh by every Pick call and set to Nothing when it ends. Being
    ''' WithEvents, they raise OnSelect and OnTerminate, which end Pick's wait loop.
    ''' </summary>
    Dim WithEvents OSelect As SelectEvents

    ''' <summary>
    ''' While this is True, Pick goes back to waiting after each selection instead of returning.
    ''' OInteraction_OnTerminate sets it to False.
    ''' </summary>
    Public ifxhunterloop As Boolean

    ''' <summary>
    ''' CreateMini_briraRaToolbar sets this field, and M_miniToolbar_OnCancel clears it, as does
    ''' Deactivate through that handler. The corner buttons test its Visible property.
    ''' </summary>
    Private WithEvents M_miniToolbar As Inventor.MiniToolbar
    Private WithEvents M_newobject1 As Inventor.MiniToolbarControl
    ''' <summary>
    ''' Each toolbar control is WithEvents, so its handler below is connected only once
    ''' CreateMini_briraRaToolbar assigns the field.
    ''' </summary>
    Private WithEvents M_button0 As Inventor.MiniToolbarButton
    Private WithEvents M_button1 As Inventor.MiniToolbarButton
    Private WithEvents M_button2 As Inventor.MiniToolbarButton
    Private WithEvents M_button3 As Inventor.MiniToolbarButton
    Private WithEvents M_button4 As Inventor.MiniToolbarButton
    Private WithEvents M_button5 As Inventor.MiniToolbarButton
    Private WithEvents M_button6 As Inventor.MiniToolbarButton
    Private WithEvents M_button7 As Inventor.MiniToolbarButton
    Private WithEvents M_button8 As Inventor.MiniToolbarButton
    Private WithEvents M_button9 As Inventor.MiniToolbarButton
    Private WithEvents M_button10 As Inventor.MiniToolbarButton
    Private WithEvents M_button11 As Inventor.MiniToolbarButton
    Private WithEvents M_button12 As Inventor.MiniToolbarButton
    Private WithEvents M_button13 As Inventor.MiniToolbarButton
    Private WithEvents M_button14 As Inventor.MiniToolbarButton
    Private WithEvents M_button15 As Inventor.MiniToolbarButton
    Private WithEvents M_button16 As Inventor.MiniToolbarButton
    Private WithEvents M_button17 As Inventor.MiniToolbarButton
    Private WithEvents M_newobject2 As Inventor.MiniToolbarControl
    Private WithEvents M_newobject3 As Inventor.MiniToolbarControl
    Private WithEvents M_newobject4 As Inventor.MiniToolbarControl
    Private WithEvents M_newobject5 As Inventor.MiniToolbarControl
    Private WithEvents M_newobject6 As Inventor.MiniToolbarControl
    Private WithEvents M_newobject7 As Inventor.MiniToolbarControl
    Private WithEvents M_newobject8 As Inventor.MiniToolbarControl
    Private WithEvents M_newobject9 As Inventor.MiniToolbarControl
    Private WithEvents M_newobject10 As Inventor.MiniToolbarControl
    Private WithEvents M_combo As Inventor.MiniToolbarComboBox
    Private WithEvents M_dropDown As Inventor.MiniToolbarDropdown
    Private WithEvents M_newobject As Inventor.MiniToolbarControl
    Private WithEvents M_generalobject As Inventor.MiniToolbarControl
    Private WithEvents M_generalobject1 As Inventor.MiniToolbarControl
    Private WithEvents M_generalobject2 As Inventor.MiniToolbarControl
    Private WithEvents M_generalobject3 As Inventor.MiniToolbarControl
    Private WithEvents M_generalobject4 As Inventor.MiniToolbarControl
    Private WithEvents M_generalobject5 As Inventor.MiniToolbarControl
    Private WithEvents M_generalobject6 As Inventor.MiniToolbarControl
    Private WithEvents M_generalobject7 As Inventor.MiniToolbarControl

    ''' <summary>
    ''' Pick waits in a loop while this is True. Either select event sets it to False.
    ''' </summary>
    Private bStillSelecting As Boolean

    ''' <summary>
    ''' Starts an interaction limited to the given filter and pumps messages until the user selects
    ''' or cancels. It then reads the document and the Part Number and Stock Number properties of
    ''' the first selected entity into M_button8's tooltip and the status bar. The oAppOselect
    ''' argument is replaced at once by g_inventorApplication. The return value is the last entity
    ''' assigned: Nothing if the selection was empty, and still the entity if reading its properties
    ''' threw.
    ''' </summary>
    Public Function Pick(ByVal filter As Inventor.SelectionFilterEnum, ByVal oAppOselect As Inventor.Application) As Object
        Try
            oAppOselect = g_inventorApplication

            'Start selection.
            bStillSelecting = True
            OInteraction = oAppOselect.CommandManager.CreateInteractionEvents()
            'Set the status bar text.
            OInteraction.StatusBarText = "briraRa Select an Object"
            'Activate selection.
            OInteraction.SelectionActive = True
            OSelect = OInteraction.SelectEvents
            'Create a selection filter.
            OSelect.AddSelectionFilter(filter)
            'Start in interaction events (set up user events).
            OInteraction.Start()
firstloop:
            'Loop until select has completed.
            While (bStillSelecting)
                ' DoEvents lets Inventor deliver OnSelect and OnTerminate on this same thread.
                ' Without it the flag would never change and the loop would never end.
                System.Windows.Forms.Application.DoEvents()
            End While

            'Get selection results.
            Dim sel As ObjectsEnumerator
            sel = OSelect.SelectedEntities
            If sel.Count > 0 Then
                ' Only the first entity is returned, even when sel.Count is higher.
                Pick = sel.Item(1)
                OInteraction.StatusBarText = "briraRa Selected Object for analyzation " & sel.Count
                Dim objSelectedOne = sel.Item(1)
                ' Definition.Document exists for component occurrences. Other selections throw and
                ' end in the Catch, which stops the interaction.
                Dim objDocument As Document = objSelectedOne.Definition.Document
                Dim strDocPath As String = objDocument.FullFileName
                Dim objPropertySets As PropertySets = objDocument.PropertySets
                Dim objDesignTrackingProps As PropertySet = objPropertySets.Item("Design Tracking Properties")
                Dim objPropPartNumber As [Property] = objDesignTrackingProps.Item("Part Number")
                Dim objPropStockNumber As [Property] = objDesignTrackingProps.Item("Stock Number")
                ' The tooltip goes on M_button8. If the mini toolbar has not been built, the field
                ' is Nothing, the access throws, and the interaction is stopped in the Catch.
                M_button8.ToolTipText = "Hunter Mode Active ..." & vbCrLf & vbCrLf & _
                    strDocPath & vbCrLf & _
                    "Part Number: " & objPropPartNumber.Value & vbCrLf & _
                    "Stock Number: " & objPropStockNumber.Value & vbCrLf & _
                    "..."
                OInteraction.StatusBarText = strDocPath
                ' The entity is removed from the selection set so that a repeated pass starts with
                ' an empty selection.
                OSelect.RemoveFromSelectedEntities(objSelectedOne)

            Else
                Pick = Nothing
                OInteraction.StatusBarText = "briraRa Select an Object  Nothing"
            End If
            ' When repeating, the loop jumps back to the wait label, and the function returns only
            ' after ifxhunterloop has been cleared.
            If ifxhunterloop = True Then
                ' Each repeated pick waits for its own select.
                bStillSelecting = True
                GoTo firstloop
            End If
            ' Stopping the interaction and releasing both objects lets a later Pick create fresh
            ' ones.
            OInteraction.Stop()
            OSelect = Nothing
            OInteraction = Nothing

            Exit Function
        Catch ex As Exception
            ' A selection whose properties can't be read still ends the interaction.
            If OInteraction IsNot Nothing Then OInteraction.Stop()
            OSelect = Nothing
            OInteraction = Nothing
        End Try
    End Function

    Private Sub OSelect_OnSelect( _
        ByVal JustSelectedEntities As Inventor.ObjectsEnumerator, _
        ByVal SelectionDevice As Inventor.SelectionDeviceEnum, _
        ByVal ModelPosition As Inventor.Point, _
        ByVal ViewPosition As Inventor.Point2d, _
        ByVal View As Inventor.View) Handles OSelect.OnSelect
        ' Ends Pick's DoEvents loop, after which Pick reads SelectedEntities.
        bStillSelecting = False
    End Sub

    ' Cancelling ends the interaction with no select, so the selection and its repeats end too.
    Private Sub OInteraction_OnTerminate() Handles OInteraction.OnTerminate
        bStillSelecting = False
        ifxhunterloop = False
    End Sub

    ' Creates the mini toolbar that holds the tools.
    Public Sub CreateMini_briraRaToolbar()
        ' This is the same pair of picture objects as in Activate, used for the title label.
        Dim bigIcon As Object = PictureDispConverter.ToIPictureDisp(My.Resources.YourBigImage)
        Dim smallIcon As Object = PictureDispConverter.ToIPictureDisp(My.Resources.YourSmallImage)

        'Get the inventor application object.
        Dim oAppAH_briraRa As Inventor.Application
        oAppAH_briraRa = g_inventorApplication

        'Create a new mini toolbar object
        M_miniToolbar = oAppAH_briraRa.CommandManager.CreateMiniToolbar()

        'Add the following controls to the named object.
        Dim objMiniTbControls As Inventor.MiniToolbarControls = M_miniToolbar.Controls

        ' Controls appear in the order they are added, and AddNewLine starts a new row. The rows
        ' are: the title; the four view-moving buttons and other tools split over two rows; the
        ' form list row; and the generate, drawing and folder row.
        M_newobject1 = objMiniTbControls.AddLabel("ifxtitletoolbar", "briraRa Services application Add-in",
                                    "www.vendor.example", smallIcon, bigIcon)

        objMiniTbControls.AddNewLine()

        M_button1 = objMiniTbControls.AddButton("MyButton1", "LT",
        "Alligns briraRa Inteface to Left-Top corner.")
        M_button1.AutoHide = True

        M_button2 = objMiniTbControls.AddButton("MyButton2", "RT",
        "Alligns briraRa Inteface to Right-Top corner.")
        M_button2.AutoHide = True

        M_miniToolbar.Controls.AddSeparator()

        M_button6 = objMiniTbControls.AddButton("MyButton6", "Project Export",
        " Exports assembly to low memory .ipt ")
        M_button6.AutoHide = True

        M_miniToolbar.Controls.AddSeparator()

        M_button9 = objMiniTbControls.AddButton("MyButton9", "fx",
        "Show Parameters")
        M_button9.AutoHide = True

        M_button0 = objMiniTbControls.AddButton("MyButton0", "?",
        "Help")
        M_button0.AutoHide = True

        objMiniTbControls.AddNewLine()

        M_button3 = objMiniTbControls.AddButton("MyButton3", "LB",
        "Alligns briraRa Inteface to Left-Bottom corner.")
        M_button3.AutoHide = True

        M_button4 = objMiniTbControls.AddButton("MyButton4", "RB",
        "Alligns briraRa Inteface to Right-Bottom corner.")
        M_button4.AutoHide = True

        M_miniToolbar.Controls.AddSeparator()

        M_button8 = objMiniTbControls.AddButton("MyButton8", "Export DXF",
        "Exports .dxf from all sheet metal components that contain flat pattern")
        M_button8.AutoHide = True

        M_button16 = objMiniTbControls.AddButton("MyButton16", "kFactor DXF",
        "Sets new kFactor for all sheet metal components")
        M_button16.AutoHide = True

        M_button17 = objMiniTbControls.AddButton("MyButton17", "CSM",
        "Convert part to sheet metal component")
        M_button17.AutoHide = True

        M_miniToolbar.Controls.AddSeparator()

        objMiniTbControls.AddNewLine()

        M_button11 = objMiniTbControls.AddButton("MyButton11", "All",
        "Show all iLogic user forms in this documents")
        M_button11.AutoHide = True

        M_generalobject = objMiniTbControls.AddLabel("Genobj", "iLogic Form List:",
                                    "The list of all iLogic user forms")
        M_generalobject.AutoHide = True

        ' The items are filled by M_button7_OnClick, which is called at the end of this method.
        ' Choosing an item runs M_dropDown_OnSelect.
        M_dropDown = objMiniTbControls.AddDropdown("briraraDropdown", True, True, True, False)

        M_dropDown.AutoHide = True

        ' These disabled labels hold only two spaces, so they take up room in their rows and show
        ' no text.
        M_newobject10 = objMiniTbControls.AddLabel("ifxstat10", "  ", "")
        M_newobject10.Enabled = False
        M_newobject10.AutoHide = True

        objMiniTbControls.AddNewLine()

        M_newobject9 = objMiniTbControls.AddLabel("ifxstat9", "  ", "")
        M_newobject9.Enabled = False
        M_newobject9.AutoHide = True

        M_button5 = objMiniTbControls.AddButton("MyButton5", "GENERATE ASSEMBLY",
        "GENERATE 3D MODEL")
        M_button5.AutoHide = True

        M_miniToolbar.Visible = True

        M_newobject8 = objMiniTbControls.AddLabel("ifxstat8", "  ", "")
        M_newobject8.Enabled = False
        M_newobject8.AutoHide = True

        M_miniToolbar.Controls.AddSeparator()

        M_button12 = objMiniTbControls.AddButton("MyButton12", "DRW",
        "Open drawing")
        M_button12.AutoHide = True

        M_miniToolbar.Controls.AddSeparator()

        M_button13 = objMiniTbControls.AddButton("MyButton13", "DIR",
        "Open directory")
        M_button13.AutoHide = True

        objMiniTbControls.AddNewLine()

        ' Fill the form list
        Try
            ' The form list is filled straight away. M_button7_OnClick checks the licence lock and
            ' catches its own errors, so this outer Catch rarely sees anything.
            M_button7_OnClick()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Raised when the user cancels the toolbar, and called directly by Deactivate. Only the
    ''' toolbar, buttons 1 to 5 and the combo field are cleared here; the other control fields keep
    ''' their objects until the next CreateMini_briraRaToolbar replaces them.
    ''' </summary>
    Private Sub M_miniToolbar_OnCancel() Handles M_miniToolbar.OnCancel
        M_miniToolbar = Nothing
        M_button1 = Nothing
        M_button2 = Nothing
        M_button3 = Nothing
        M_button4 = Nothing
        M_button5 = Nothing
        M_combo = Nothing
    End Sub

    Private Sub M_miniToolbar_OnApply() Handles M_miniToolbar.OnApply
    End Sub

    ' Shows the iLogic form selected in the drop-down through a temporary rule.
    Private Sub M_dropDown_OnSelect() Handles M_dropDown.OnSelect
        Dim oDoc As Document
        Dim oApp As Inventor.Application
        oApp = g_inventorApplication
        Dim oAddIn As ApplicationAddIn
        Dim oRuleName As String
        oRuleName = "briraRa_FormSHW"
        Dim oText As String
        ' Inside the generated rule, the form name sits in a VB string literal. Any quote in the
        ' name is therefore doubled, so a form named a"b is written as "a""b".
        oText = "'This code snippet has been generated by briraRa Services Add-on." & vbCrLf &
            "'It is strictly recommended to avoid any script or text changes by the end user." & vbCrLf &
            "'briraRa Services warranty can be accepted only for the orginal code created by briraRa Services s.r.o.. " & vbCrLf &
            "Try" & vbCrLf &
            "iLogicForm.Show(" & Chr(34) & Replace(M_dropDown.SelectedItem.Text, Chr(34), Chr(34) & Chr(34)) & Chr(34) & ", FormMode.NonModal)" & vbCrLf &
            "Catch" & vbCrLf &
            "End Try" & vbCrLf & "'briraRa Services End"
        oDoc = oApp.ActiveDocument
        Dim aFound As Boolean = False

        Try
            'Check for the iLogic addin
            For Each oAddIn In oApp.ApplicationAddIns
                ' The first add-in whose display name contains "iLogic" is activated and used, and
                ' the Exit For at the end stops the search there. The automation object is
                ' late-bound, so each call on it is resolved when it runs.
                If InStr(oAddIn.DisplayName, "iLogic") > 0 Then
                    oAddIn.Activate()
                    oDoc.Activate()
                    ' Get the iLogic automation object.
                    Dim iLogicAuto As Object
                    iLogicAuto = oAddIn.Automation
                    Dim rules As Object
                    rules = iLogicAuto.Rules(oDoc)
                    Try
                        For Each rule In rules
                            ' Find the rule with the given name
                            If rule.Name = oRuleName Then
                                ' The rule is made inactive before it is deleted.
                                iLogicAuto.GetRule(oDoc, oRuleName).IsActive = False
                                aFound = True
                                Exit For
                            End If
                        Next
                    Catch ex As Exception
                        MsgBox("Unable to loop througth the Rules. Please contact briraRa Services support center.")
                    End Try

                    'Delete the rule if it exists
                    If aFound = True Then
                        Dim iMsgStr As String = "yes"
                        If iMsgStr = "yes" Then
                            iLogicAuto.DeleteRule(oDoc, oRuleName)
                        Else
                            MsgBox("Operation cancelled...", _
                                MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Excitech iLogic")
                            Exit Sub
                        End If
                    Else
                        'Add, run and delete the rule
                        Try
                            ' The rule is added as inactive and then run once by name, so only
                            ' RunRule starts it.
                            iLogicAuto.AddRule(oDoc, oRuleName, oText).IsActive = False
                            iLogicAuto.RunRule(oDoc, oRuleName)
                            iLogicAuto.DeleteRule(oDoc, oRuleName)
                        Catch ex As Exception
                            MsgBox("Unable to add rule. Please contact briraRa Services support center.")
                        End Try
                    End If
                    ' This second delete usually throws and is swallowed, because the rule is
                    ' already gone. It removes the rule when RunRule failed before the first
                    ' delete.
                    Try
                        iLogicAuto.DeleteRule(oDoc, oRuleName)
                    Catch
                    End Try
                    Exit For
                End If
            Next
        Catch
            MsgBox("Unable to Activate iLogic Add-in. Please contact briraRa Services support center.")

        End Try
        ' This empties Inventor's undo list, so the rule's added and deleted steps, and every
        ' earlier step, can no longer be undone.
        oApp.TransactionManager.ClearAllTransactions() 'because of size
    End Sub

    ' Shows all iLogic forms of the document.
    Private Sub M_button11_OnClick() Handles M_button11.OnClick
        Try
            Dim oApp As Inventor.Application
            oApp = g_inventorApplication
            ' Screen updating stays off until the end of this method. The iLogic Catch turns it
            ' back on early, and the last line turns it on again.
            oApp.ScreenUpdating = False
            Dim oRuleName As String
            oRuleName = "briraRa_FormSHW"
            Dim oText As String
            oText = "'This code snippet has been generated by briraRa Services Add-on." & vbCrLf &
                "'It is strictly recommended to avoid any script or text changes by the end user." & vbCrLf &
                "'briraRa Services warranty can be accepted only for the orginal code created by briraRa Services s.r.o.. " & vbCrLf & vbCrLf &
                "Try" & vbCrLf &
                "Dim onames As String" & vbCrLf & _
                "For Each onames In iLogicForm.FormNames" & vbCrLf & _
                "iLogicForm.Show(onames)" & vbCrLf & _
                "Next" & vbCrLf &
                "Catch" & vbCrLf &
                "End Try" & vbCrLf & "'briraRa Services End"
            Dim oDoc As Document
            oDoc = oApp.ActiveDocument
            Dim aFound As Boolean = False

            Dim oAddIn As ApplicationAddIn
            Dim oAddIns As ApplicationAddIns
            oAddIns = oApp.ApplicationAddIns
            Try
                For Each oAddIn In oAddIns
                    If InStr(oAddIn.DisplayName, "iLogic") > 0 Then
                        oAddIn.Activate()
                        oDoc.Activate()
                        ' Get the iLogic automation object.
                        Dim iLogicAuto As Object
                        iLogicAuto = oAddIn.Automation
                        Dim rules As Object
                        rules = iLogicAuto.Rules(oDoc)
                        Try
                            For Each rule In rules
                                ' Find the rule with the given name
                                If rule.Name = oRuleName Then
                                    aFound = True
                                    iLogicAuto.GetRule(oDoc, oRuleName).IsActive = False
                                    Exit For
                                End If
                            Next
                        Catch ex As Exception
                        End Try

                        'Delete the rule if it exists
                        If aFound = True Then
                            Dim iMsgStr As String = "yes"
                            If iMsgStr = "yes" Then
                                iLogicAuto.DeleteRule(oDoc, oRuleName)
                            Else
                                MsgBox("Operation cancelled...", _
                                    MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Excitech iLogic")
                                Exit Sub
                            End If
                        Else
                            'Add, run and delete the rule
                            Try
                                ' The rule is made inactive after it is added and before it is run
                                ' explicitly.
                                iLogicAuto.AddRule(oDoc, oRuleName, oText)
                                iLogicAuto.GetRule(oDoc, oRuleName).IsActive = False
                                iLogicAuto.RunRule(oDoc, oRuleName)
                                iLogicAuto.DeleteRule(oDoc, oRuleName)
                            Catch ex As Exception
                                MsgBox("Unable to add rule. Please contact briraRa Services support center.")
                            End Try
                        End If
                        Exit For
                    End If
                Next
            Catch
                MsgBox("Unable to Activate iLogic Add-in. Please contact briraRa Services support center.")
                oApp.ScreenUpdating = True
            End Try
            oApp.TransactionManager.ClearAllTransactions() 'because of size
            oApp.ScreenUpdating = True

        Catch
            MsgBox("briraRa MiniToolbar Error - TB0011")

        End Try
    End Sub

    ' Exports the flat patterns of all sheet metal components to DXF.
    Private Sub M_button8_OnClick() Handles M_button8.OnClick
        Try
            Dim oApp As Inventor.Application
            oApp = g_inventorApplication
            oApp.ScreenUpdating = True
            Try
                Dim oMainDoc As Document
                oMainDoc = oApp.ActiveDocument

                If oMainDoc.DocumentType <> DocumentTypeEnum.kAssemblyDocumentObject Then
                    Exit Sub
                End If

                ' Walk through the children
                For Each oDoc As Document In oApp.ActiveDocument.AllReferencedDocuments
                    ' Only sheet metal definitions are exported; plain parts and sub-assemblies
                    ' are passed over.
                    If oDoc.ComponentDefinition.Type = Inventor.ObjectTypeEnum.kSheetMetalComponentDefinitionObject Then
                        Dim oSheetMetalDef As SheetMetalComponentDefinition = oDoc.ComponentDefinition
                        ' Create the flat pattern if the part has none
                        Try
                            ' The user is asked once per part that lacks a flat pattern. Yes
                            ' unfolds it and leaves the flat pattern edit; No skips the part with
                            ' Continue For. If this check itself throws, the part goes on to
                            ' export anyway.
                            If oSheetMetalDef.HasFlatPattern = False Then
                                Dim iFXcreatefp As System.Windows.Forms.DialogResult = System.Windows.Forms.MessageBox.Show("Do you want to create flat pattern for this component? " & oDoc.DisplayName, "briraRa Services Add-in DXF Export", System.Windows.Forms.MessageBoxButtons.YesNo)
                                If iFXcreatefp = System.Windows.Forms.DialogResult.Yes Then
                                    Try
                                        oSheetMetalDef.Unfold()
                                        oSheetMetalDef.FlatPattern.ExitEdit()
                                    Catch ex As Exception
                                        MsgBox("Unable to create flat pattern")
                                    End Try

                                Else
                                    Continue For

                                End If
                            End If
                        Catch

                        End Try

                        ' The file name is the stock number, or the display name if it is empty
                        Dim dxfFileName As String
                        Dim oPropsSets As Inventor.PropertySets = oDoc.PropertySets
                        Dim oDesignProps As Inventor.PropertySet = oPropsSets.Item("Design Tracking Properties")
                        Dim oStockNumberProp As Inventor.Property = oDesignProps.Item("Stock Number")
                        ' An empty Stock Number falls back to the display name. A Stock Number
                        ' that contains characters not allowed in file names makes the write below
                        ' fail, which ends in "Error in procedure" and stops the whole loop.
                        If oStockNumberProp.Value.ToString() = "" Then
                            dxfFileName = oDoc.DisplayName & ".dxf"
                        Else
                            dxfFileName = oStockNumberProp.Value & ".dxf"
                        End If
                        Dim oPartMat As Object = oDoc.ComponentDefinition.Material.Name
                        oApp.Documents.Open(oDoc.FullFileName, True)
                        ' Get the thickness info.
                        oSheetMetalDef.FlatPattern.Edit()
                        Dim oFPThickInV As Object
                        ' Thickness is stored in centimetres, so it is multiplied by 10. For
                        ' example, 0.2 cm becomes 2. The number is turned into text with the
                        ' current culture, so a fractional thickness can contain a comma in the
                        ' folder name.
                        oFPThickInV = oSheetMetalDef.Thickness.Value * 10 'thickness in mm

                        Dim oDataIO As DataIO = oDoc.ComponentDefinition.DataIO

                        ' The part before "?" selects flat-pattern DXF output, and each name=value
                        ' option after it is separated by "&". The list of layers to hide is
                        ' separated by ";".
                        Dim oDxfFormat As String = "FLAT PATTERN DXF?AcadVersion=2000&RebaseGeometry=True&SimplifySpline=True&InteriorProfilesLayer=IV_INTERIOR_PROFILES&InvisibleLayers=IV_TANGENT;IV_BEND;IV_BEND_DOWN;IV_ARC_CENTERS;IV_FEATURE_PROFILES;IV_FEATURE_PROFILES_DOWN;IV_ALTREP_FRONT;IV_ALTREP_BACK;IV_UNCONSUMED_SKETCHES;IV_ROLL_TANGENT;IV_ROLL&SplineToleranceDouble=0.01"
                        ' One directory per thickness and material
                        Dim stroutputdir As String = oMainDoc.FullFileName
                        ' Four characters are cut from the end, which removes a ".iam" extension.
                        ' For example, frame.iam with 2 mm Steel parts gives the folder "frame
                        ' DXF\2 Steel\".
                        stroutputdir = stroutputdir.Substring(0, stroutputdir.Length - 4)
                        Dim oPartDxfDir As Object = stroutputdir & " DXF\" & oFPThickInV & " " & oPartMat & "\"
                        ' CreateDirectory also creates any missing parent folders, including the
                        ' base DXF folder.
                        If System.IO.Directory.Exists(oPartDxfDir) = False Then
                            System.IO.Directory.CreateDirectory(oPartDxfDir)
                        End If
                        'Write the DXF file.
                        oDataIO.WriteDataToFile(oDxfFormat, oPartDxfDir & dxfFileName)
                        ' The part is closed without saving after its DXF has been written.
                        oDoc.Close(True)
                    Else
                    End If
                Next

                Dim dxfpassypath As String
                dxfpassypath = oMainDoc.FullFileName
                ' The base folder is created here as well, so Explorer opens even when no sheet
                ' metal part was exported.
                dxfpassypath = dxfpassypath.Substring(0, dxfpassypath.Length - 4) & " DXF\"
                If System.IO.Directory.Exists(dxfpassypath) = False Then System.IO.Directory.CreateDirectory(dxfpassypath)
                System.Diagnostics.Process.Start("explorer.exe", dxfpassypath)

            Catch
                MsgBox("Error in procedure")
            End Try
        Catch
            MsgBox("briraRa MiniToolbar Error - TB008")
        End Try

    End Sub

    ' Sets a linear unfold method with the entered k-factor on all sheet metal components.
    Private Sub M_button16_OnClick() Handles M_button16.OnClick
        Dim rtoinput As String
        Try
            Dim oApp As Inventor.Application
            oApp = g_inventorApplication
            oApp.ScreenUpdating = True
            Dim rinputvalue As String
            ' Cancel returns an empty string, which fails TryParse and shows the range message.
            rinputvalue = InputBox("Please, enter your kFactor value", "Kfactor input")
            ' The value is read with a dot as the decimal sign in any culture, and a comma counts as
            ' a dot, as in the text that is passed on below.
            Dim dKFactorValue As Double
            ' A comma is read as the decimal point. For example, "0,44" parses as 0.44 and passes
            ' the range test.
            If Double.TryParse(Replace(rinputvalue, ",", "."), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, dKFactorValue) = False Then
                MsgBox("briraRa MiniToolbar Error - The value must be numeric, must contain DOT instead of COMMA, and must be in range between 0.01 and 1")
                Exit Sub
            End If
            ' Only values above 0 and up to 1 are accepted. For example, 0 and 1.5 are both
            ' rejected with the same message.
            If (dKFactorValue <= 0 Or dKFactorValue > 1 Or rinputvalue = "") Then
                MsgBox("briraRa MiniToolbar Error - The value must be numeric, must contain DOT instead of COMMA, and must be in range between 0.01 and 1")
                Exit Sub
            End If
            Try
                ' Use a dot as decimal separator
                For Each rval In rinputvalue
                    If CStr(rval) = "," Then
                        rval = "."c
                    End If
                    rtoinput = rtoinput & CStr(rval)
                Next

                Dim oMainDoc As Document
                oMainDoc = oApp.ActiveDocument

                ' The parts are changed only when an assembly is active; otherwise the method ends
                ' silently after validating the input.
                If oMainDoc.DocumentType <> DocumentTypeEnum.kAssemblyDocumentObject Then Exit Sub
                ' Walk through the children
                For Each oDoc As Document In oApp.ActiveDocument.AllReferencedDocuments
                    ' Each document has its own Try, so a failure on one part does not stop the
                    ' others.
                    Try
                        If oDoc.ComponentDefinition.Type = Inventor.ObjectTypeEnum.kSheetMetalComponentDefinitionObject Then
                            Dim oSheetMetalDef As SheetMetalComponentDefinition = oDoc.ComponentDefinition

                            Dim sMethodName As String
                            sMethodName = "kFactor_eltaNia"
                            Dim oLinearMethod As UnfoldMethod
                            Dim oUnfoldMethod As UnfoldMethod
                            Try
                                ' The second unfold method is made active first, so
                                ' kFactor_eltaNia is not the active method when it is deleted
                                ' below. A part with fewer than two methods shows the message and
                                ' carries on.
                                oUnfoldMethod = oSheetMetalDef.UnfoldMethods.Item(2)
                                oSheetMetalDef.UnfoldMethod = oUnfoldMethod
                            Catch
                                MsgBox("briraRa MiniToolbar Error - Activating default")
                            End Try
                            'Removes an existing method named "kFactor_eltaNia"
                            Dim ioname As Integer = 0
                            For Each ifxtext In oSheetMetalDef.UnfoldMethods
                                ioname = ioname + 1
                                ' ioname follows the 1-based position of the method being
                                ' enumerated, and that position is used to delete the method by
                                ' index.
                                If ifxtext.Name = sMethodName Then
                                    Try
                                        oSheetMetalDef.UnfoldMethods.Item(ioname).Delete()
                                    Catch
                                        MsgBox("briraRa MiniToolbar Error - The deleting error")
                                    End Try
                                End If
                            Next
                            Try
                                ' The method is added with the k-factor text as its value
                                ' expression and then made active. A failure shows a message and
                                ' the loop moves on to the next part.
                                oLinearMethod = oSheetMetalDef.UnfoldMethods.AddLinearUnfoldMethod(sMethodName, rtoinput)
                                oSheetMetalDef.UnfoldMethod = oLinearMethod
                            Catch
                                MsgBox("briraRa MiniToolbar Error - Activating brirara method")
                            End Try
                        Else
                        End If
                    Catch ex As Exception
                    End Try
                Next
            Catch
                MsgBox("Error in procedure: ")
            End Try
        Catch
            MsgBox("briraRa MiniToolbar Error - TB016")

        End Try
    End Sub

    ' Converts the parts of the assembly to sheet metal components.
    Private Sub M_button17_OnClick() Handles M_button17.OnClick
        Dim oApp As Inventor.Application
        Dim oDocMain As Document
        Try
            oApp = g_inventorApplication
            oDocMain = oApp.ActiveDocument
            If oDocMain.DocumentType <> DocumentTypeEnum.kAssemblyDocumentObject Then
                Exit Sub
            End If
            For Each oRefDoc As Document In oApp.ActiveDocument.AllReferencedDocuments
                Dim oDef As ComponentDefinition = oRefDoc.ComponentDefinition
                Try
                    ' The test is for a part definition type, so parts that are already sheet
                    ' metal, and any sub-assemblies, are passed over.
                    If oDef.Type = ObjectTypeEnum.kPartComponentDefinitionObject Then
                        Dim oOpenedDoc As Inventor._Document
                        oOpenedDoc = oApp.Documents.Open(oRefDoc.FullFileName, True)

                        ' The question is asked after the part has been opened, so the part on
                        ' screen is the one being converted.
                        Dim iConvertAnswer As MsgBoxResult = MsgBox("Do you want to convert this document into sheet metal component?",
                           MsgBoxStyle.YesNoCancel, "eltaNia Addin - Convert to sheet metal")
                        If iConvertAnswer = MsgBoxResult.Yes Then
                            Try
                                ' The thickness is the distance between two selected faces
                                Dim oSelPlane1 As Object = oApp.CommandManager.Pick(SelectionFilterEnum.kPartFacePlanarFilter, "Select Plane1")
                                Dim oSelPlane2 As Object = oApp.CommandManager.Pick(SelectionFilterEnum.kPartFacePlanarFilter, "Select Plane2")
                                oApp.MeasureTools.GetMinimumDistance(oSelPlane1, oSelPlane2)
                                Dim dMincalcDist As Double
                                dMincalcDist = oApp.MeasureTools.GetMinimumDistance(oSelPlane1, oSelPlane2)
                                ' Sheet metal sub type
                                oRefDoc.SubType = "{9C464203-9BAE-11D3-8BAD-0060B0CE6BB4}"

                                Dim oShtMetalCompDef As SheetMetalComponentDefinition = oRefDoc.ComponentDefinition
                                ' The distance is turned into millimetres for display and
                                ' rounding. For example, 0.2999 cm gives 2.999 mm, which rounds to
                                ' 3.00 and is stored as 0.3 cm.
                                Dim oSheetMetalThicknessValue As Double = dMincalcDist * 10
                                MsgBox(oSheetMetalThicknessValue, MsgBoxStyle.Information, "Information")
                                Try
                                    Dim roundno As Double = Math.Round(oSheetMetalThicknessValue, 2, MidpointRounding.AwayFromZero)
                                    ' The parameter is held in centimetres, so the millimetres are
                                    ' divided by 10.
                                    oShtMetalCompDef.Thickness.Value = roundno / 10
                                Catch
                                End Try
                                Try
                                    oOpenedDoc.Save()
                                    oOpenedDoc.Close(False)
                                Catch
                                End Try

                                ' Apply the sheet metal styles
                                Try
                                    ' The part is saved and closed first, then opened again before
                                    ' the styles command runs, and then saved and closed once
                                    ' more.
                                    oOpenedDoc = oApp.Documents.Open(oRefDoc.FullFileName, True)
                                    Dim oCommandStyles As ControlDefinition = oApp.CommandManager.ControlDefinitions.Item("SheetMetalStylesCmd")
                                    oCommandStyles.Execute2(True)
                                    oOpenedDoc.Save()
                                    oOpenedDoc.Close(False)
                                Catch ex As Exception
                                End Try

                            Catch
                                MsgBox("Some error occurred, make sure the selected file is not read-only or a library item.", MsgBoxStyle.Critical)
                            End Try
                        ElseIf iConvertAnswer = MsgBoxResult.Cancel Then
                            ' Cancel closes the current part without saving and stops processing
                            ' the rest.
                            oOpenedDoc.Close(False)
                            Exit For
                        End If
                        ' After the Yes path has already closed the document, this Close throws,
                        ' and the empty Catch below moves on to the next part.
                        oOpenedDoc.Close(False)
                    End If
                Catch
                End Try

            Next
        Catch
            MsgBox("briraRa MiniToolbar Error - TB017")
        End Try
    End Sub

    ' Opens the drawing of the active document.
    Private Sub M_button12_OnClick() Handles M_button12.OnClick
        Try
            Dim oApp As Inventor.Application
            oApp = g_inventorApplication
            Dim oDoc As Document
            oDoc = oApp.ActiveDocument
            Dim oBrowserNode As BrowserNode
            oBrowserNode = oDoc.BrowserPanes.ActivePane.TopNode
            oBrowserNode.DoSelect()
            Dim oCommandS As ControlDefinition
            oCommandS = oApp.CommandManager.ControlDefinitions.Item("CMxOpenDrawingCmd")
            oCommandS.Execute2(True)
        Catch
            MsgBox("briraRa MiniToolbar Error - TB012")
        End Try

    End Sub

    ' Opens the directory of the active document.
    Private Sub M_button13_OnClick() Handles M_button13.OnClick
        ' An unsaved document has an empty FullFileName, so GetDirectoryName throws and the
        ' handler shows its error message.
        Try
            Dim oApp As Inventor.Application
            oApp = g_inventorApplication
            Dim oDoc As Document
            oDoc = oApp.ActiveDocument
            Dim dirpath As String = System.IO.Path.GetDirectoryName(oDoc.FullFileName)
            System.Diagnostics.Process.Start("explorer.exe", dirpath)
        Catch
            MsgBox("briraRa MiniToolbar Error - TB013")
        End Try
    End Sub

    ''' <summary>
    ''' Performs the same corner construction as the part version in the Automate handler, but on
    ''' the active assembly, and adds a fixed point at the origin. A document that is not an
    ''' assembly fails the cast and shows the error message.
    ''' </summary>
    Private Sub M_button15_OnClick() Handles M_button15.OnClick
        Try
            Dim oApp As Inventor.Application
            oApp = g_inventorApplication
            Dim oDoc As AssemblyDocument
            oDoc = oApp.ActiveDocument
            Dim oCompDefn As AssemblyComponentDefinition
            oCompDefn = oDoc.ComponentDefinition
            Dim minX As Double
            Dim maxX As Double
            Dim minY As Double
            Dim maxY As Double
            Dim minZ As Double
            Dim maxZ As Double
            'Get the model extents.
            minX = oCompDefn.RangeBox.MinPoint.X
            maxX = oCompDefn.RangeBox.MaxPoint.X
            minY = oCompDefn.RangeBox.MinPoint.Y
            maxY = oCompDefn.RangeBox.MaxPoint.Y
            minZ = oCompDefn.RangeBox.MinPoint.Z
            maxZ = oCompDefn.RangeBox.MaxPoint.Z
            Dim wp_Org As WorkPoint
            wp_Org = oCompDefn.WorkPoints.AddFixed(oApp.TransientGeometry.CreatePoint(0, 0, 0), False)

            Dim wp_NNN As WorkPoint
            Dim wp_NNX As WorkPoint
            Dim wp_NXX As WorkPoint
            Dim wp_NXN As WorkPoint
            Dim wp_XXX As WorkPoint
            Dim wp_XXN As WorkPoint
            Dim wp_XNN As WorkPoint
            Dim wp_XNX As WorkPoint
            wp_Org.Name = "briraRa_Org"
            wp_NNN = oCompDefn.WorkPoints.AddFixed(oApp.TransientGeometry.CreatePoint(minX, minY, minZ), False)
            wp_NNN.Name = "briraRa_NNN"
            wp_NNX = oCompDefn.WorkPoints.AddFixed(oApp.TransientGeometry.CreatePoint(minX, minY, maxZ), False)
            wp_NNX.Name = "briraRa_NNX"
            wp_NXX = oCompDefn.WorkPoints.AddFixed(oApp.TransientGeometry.CreatePoint(minX, maxY, maxZ), False)
            wp_NXX.Name = "briraRa_NXX"
            wp_NXN = oCompDefn.WorkPoints.AddFixed(oApp.TransientGeometry.CreatePoint(minX, maxY, minZ), False)
            wp_NXN.Name = "briraRa_NXN"
            wp_XXX = oCompDefn.WorkPoints.AddFixed(oApp.TransientGeometry.CreatePoint(maxX, maxY, maxZ), False)
            wp_XXX.Name = "briraRa_XXX"
            wp_XXN = oCompDefn.WorkPoints.AddFixed(oApp.TransientGeometry.CreatePoint(maxX, maxY, minZ), False)
            wp_XXN.Name = "briraRa_XXN"
            wp_XNN = oCompDefn.WorkPoints.AddFixed(oApp.TransientGeometry.CreatePoint(maxX, minY, minZ), False)
            wp_XNN.Name = "briraRa_XNN"
            wp_XNX = oCompDefn.WorkPoints.AddFixed(oApp.TransientGeometry.CreatePoint(maxX, minY, maxZ), False)
            wp_XNX.Name = "briraRa_XNX"
            Dim oWorkPlane = oCompDefn.WorkPlanes.Item(New Object)
            oWorkPlane.SetByThreePoints(wp_XXN, wp_XNN, wp_NNN)
            oWorkPlane.Name = "ssssss"

        Catch
            MsgBox("briraRa MiniToolbar Error - TB015")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the named command through its definition and shows an error message on failure.
    ''' </summary>
    Private Sub M_button14_OnClick() Handles M_button14.OnClick
        Try
            Dim oApp As Inventor.Application
            oApp = g_inventorApplication
            Dim oCommandS14 As ControlDefinition
            oCommandS14 = oApp.CommandManager.ControlDefinitions.Item("AppOpenCommandWindowCmd")
            oCommandS14.Execute2(True)
        Catch
            MsgBox("briraRa MiniToolbar Error - TB014")
        End Try
    End Sub

    Private Sub M_button10_OnClick() Handles M_button10.OnClick
        Try
        Catch
            MsgBox("briraRa MiniToolbar Error - TB010")
        End Try
    End Sub

    ' Shows the parameters dialog.
    Private Sub M_button9_OnClick() Handles M_button9.OnClick
        Try
            Dim oApp As Inventor.Application
            oApp = g_inventorApplication
            Dim oCommand9 As ControlDefinition
            oCommand9 = oApp.CommandManager.ControlDefinitions.Item("AppParametersCmd")
            oCommand9.Execute2(True)
        Catch
            MsgBox("briraRa MiniToolbar Error - TB009")
        End Try
    End Sub

    ' Help
    Private Sub M_button0_OnClick() Handles M_button0.OnClick
        Try
            System.Diagnostics.Process.Start("www.vendor.example")
        Catch
            MsgBox("briraRa MiniToolbar Error - TB000")
        End Try
    End Sub

    ' Moves the view to the left-top corner.
    Private Sub M_button1_OnClick() Handles M_button1.OnClick
        ' The button is disabled while the handler runs and enabled again at the end, even after
        ' an error, because the Catch does not leave the method. The four corner buttons differ
        ' only in the signs passed to Move: left-top (−,−), right-top (−,+), left-bottom (+,−) and
        ' right-bottom (+,+).
        M_button1.Enabled = False
        Dim oApp As Inventor.Application
        oApp = g_inventorApplication
        Try
            If Me.M_miniToolbar.Visible = True Then
                Dim oDoc As Document
                oDoc = oApp.ActiveDocument
                ' The file name is read but never used; with no document open, this read throws
                ' and shows the handler's error.
                Dim Filenamehunt As String = oDoc.FullFileName

                oApp.ScreenUpdating = False
                oApp.ActiveView.Move(-10000, -10000, 0, 0)
                Try
                    iCreateDoc()
                Catch ex As Exception
                    oApp.ScreenUpdating = True
                End Try
                oApp.ScreenUpdating = True
            End If
            oApp.ScreenUpdating = True
        Catch
            MsgBox("briraRa MiniToolbar Error - TB001")
        End Try
        M_button1.Enabled = True
    End Sub

    ' Moves the view to the right-top corner.
    Private Sub M_button2_OnClick() Handles M_button2.OnClick
        M_button2.Enabled = False
        Dim oApp As Inventor.Application
        oApp = g_inventorApplication
        Try
            If Me.M_miniToolbar.Visible = True Then
                Dim oDoc As Document
                oDoc = oApp.ActiveDocument
                Dim Filenamehunt As String = oDoc.FullFileName

                oApp.ScreenUpdating = False
                oApp.ActiveView.Move(-10000, 10000, 0, 0)
                Try
                    iCreateDoc()
                Catch ex As Exception
                    oApp.ScreenUpdating = True
                End Try
                oApp.ScreenUpdating = True
            End If
            oApp.ScreenUpdating = True
        Catch
            MsgBox("briraRa MiniToolbar Error - TB002")
        End Try
        M_button2.Enabled = True
    End Sub

    ' Moves the view to the left-bottom corner.
    Private Sub M_button3_OnClick() Handles M_button3.OnClick
        M_button3.Enabled = False
        Dim oApp As Inventor.Application
        oApp = g_inventorApplication
        Try
            If Me.M_miniToolbar.Visible = True Then
                Dim oDoc As Document
                oDoc = oApp.ActiveDocument
                Dim Filenamehunt As String = oDoc.FullFileName

                oApp.ScreenUpdating = False
                oApp.ActiveView.Move(10000, -10000, 0, 0)
                Try
                    iCreateDoc()
                Catch ex As Exception
                    oApp.ScreenUpdating = True
                End Try
                oApp.ScreenUpdating = True
            End If
            oApp.ScreenUpdating = True
        Catch
            MsgBox("briraRa MiniToolbar Error - TB003")
        End Try
        M_button3.Enabled = True

    End Sub

    ' Moves the view to the right-bottom corner.
    Private Sub M_button4_OnClick() Handles M_button4.OnClick
        M_button4.Enabled = False
        Dim oApp As Inventor.Application
        oApp = g_inventorApplication
        Try
            If Me.M_miniToolbar.Visible = True Then
                Dim oDoc As Document
                oDoc = oApp.ActiveDocument
                Dim Filenamehunt As String = oDoc.FullFileName

                oApp.ScreenUpdating = False
                oApp.ActiveView.Move(10000, 10000, 0, 0)
                Try
                    iCreateDoc()
                Catch ex As Exception
                    oApp.ScreenUpdating = True
                End Try
                oApp.ScreenUpdating = True
            End If
            oApp.ScreenUpdating = True
        Catch
            MsgBox("briraRa MiniToolbar Error - TB004")
        End Try
        M_button4.Enabled = True
    End Sub

    ' Copies the key parameters of the main assembly into the referenced documents.
    Private Sub M_button5_OnClick() Handles M_button5.OnClick

        Try
            Try
                Dim oApp As Inventor.Application
                oApp = g_inventorApplication
                If oApp.ActiveDocumentType <> DocumentTypeEnum.kAssemblyDocumentObject Then
                    MsgBox("The Assembly file is required for this operation.")
                ElseIf oApp.ActiveDocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
                    ' Updates are deferred and the screen is frozen while parameters are written,
                    ' then both are restored after the If block.
                    oApp.AssemblyOptions.DeferUpdate = True
                    oApp.ScreenUpdating = False

                    ' Documents with this authority are skipped
                    Dim briraRaAuthorityValue As String
                    briraRaAuthorityValue = "Passive"

                    ' Sub-assemblies
                    Try
                        oApp.ActiveDocument.Update2(True)

                        For Each document1 As Object In oApp.ActiveDocument.AllReferencedDocuments
                            Try
                                If document1.DocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
                                    Dim oThisdoc As AssemblyDocument
                                    oThisdoc = document1
                                    ' The Authority iProperty must equal "Passive" exactly for the
                                    ' document to be skipped.
                                    If briraRaAuthorityValue = oThisdoc.PropertySets.Item("Design Tracking Properties").Item("Authority").Value Then
                                        Continue For 'skips documents that have the same authority setting
                                    End If

                                    Try
                                        For Each iParam_01 As Inventor.Parameter In oApp.ActiveDocument.Componentdefinition.Parameters.UserParameters
                                            ' iseepar holds the name of the parameter being
                                            ' copied, for use in the error message.
                                            iseepar = iParam_01.Name
                                            If iParam_01.IsKey = True Then
                                                Try
                                                    ' Setting the value throws when the target lacks the
                                                    ' parameter, and the Catch then adds it. If the add
                                                    ' throws as well, for example when the existing
                                                    ' parameter has a different unit type, the error
                                                    ' leaves this document's loop, and the message at
                                                    ' the outer Catch names the parameter and the file.
                                                    oThisdoc.ComponentDefinition.Parameters.UserParameters(iParam_01.Name).Value = iParam_01.Value
                                                    oThisdoc.ComponentDefinition.Parameters.UserParameters.Item(iParam_01.Name).IsKey = True
                                                Catch
                                                    ' The parameter does not exist yet
                                                    oThisdoc.ComponentDefinition.Parameters.UserParameters.AddByValue(iParam_01.Name, iParam_01.Value, iParam_01.Units)
                                                    oThisdoc.ComponentDefinition.Parameters.UserParameters.Item(iParam_01.Name).IsKey = True
                                                End Try
                                            End If
                                        Next
                                    Catch
                                        MsgBox("Error: Same parameter with diffrent type > " + iseepar + " Please contact briraRa Services support center." + oThisdoc.FullFileName + "...<")
                                    End Try
                                Else
                                End If
                            Catch
                            End Try
                        Next
                    Catch
                        MsgBox("Fatal error for each 01ASM: ", MsgBoxStyle.Information, Title:="info")
                    End Try

                    ' Parts
                    Try
                        oApp.ActiveDocument.Update2(True)

                        For Each document2 As Object In oApp.ActiveDocument.AllReferencedDocuments

                            If document2.DocumentType = DocumentTypeEnum.kPartDocumentObject Then
                                Dim oDocpart As PartDocument
                                oDocpart = document2

                                If briraRaAuthorityValue = oDocpart.PropertySets.Item("Design Tracking Properties").Item("Authority").Value Then
                                    Continue For 'skips documents that have the same authority setting
                                End If

                                Try
                                    ' The parameters of the top assembly are read again for every
                                    ' part, so a part gets the same values as the sub-assemblies
                                    ' did.
                                    For Each iParam_02 As Inventor.Parameter In oApp.ActiveDocument.Componentdefinition.Parameters.UserParameters
                                        iseepar = iParam_02.Name
                                        If iParam_02.IsKey = True Then
                                            Try
                                                oDocpart.ComponentDefinition.Parameters.UserParameters(iParam_02.Name).Value = iParam_02.Value
                                                oDocpart.ComponentDefinition.Parameters.UserParameters.Item(iParam_02.Name).IsKey = True
                                            Catch
                                                ' The parameter does not exist yet
                                                oDocpart.ComponentDefinition.Parameters.UserParameters.AddByValue(iParam_02.Name, iParam_02.Value, iParam_02.Units)
                                                oDocpart.ComponentDefinition.Parameters.UserParameters.Item(iParam_02.Name).IsKey = True
                                            End Try
                                        End If
                                    Next
                                Catch
                                    MsgBox("Error: Same parameter with diffrent type > " + iseepar + " Please contact briraRa Services support center." + oDocpart.FullFileName + "...<")
                                End Try
                            End If
                        Next

                        ' The assembly is updated once after all parts have their values.
                        oApp.ActiveDocument.Update2(True)
                    Catch
                        MsgBox("Fatal error for each 02PRT: ", MsgBoxStyle.Information, Title:="info")
                    End Try

                    ' Parameters whose comment lists file names (separated by ";") are copied to those files
                    Try
                        Try
                            For Each iParam_03 As Object In oApp.ActiveDocument.Componentdefinition.Parameters.UserParameters
                                ' This reads as (Comment = "") = False, so only parameters with a
                                ' non-empty comment are processed.
                                If iParam_03.Comment = "" = False Then
                                    Dim iParTxt As String = iParam_03.Comment
                                    ' The comment is split on ";" with no trimming. For example,
                                    ' "frame.iam;plate.ipt" gives two names, but "frame.iam;
                                    ' plate.ipt" gives " plate.ipt", which never matches.
                                    Dim words As String() = iParTxt.Split(New [Char]() {";"c})
                                    For Each word As String In words
                                        For Each oRefDoc As Object In oApp.ActiveDocument.AllReferencedDocuments
                                            If oRefDoc.DocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
                                                Dim oAssyDocname As AssemblyDocument = oRefDoc
                                                Dim FullName2 As String = oAssyDocname.FullFileName
                                                Dim oFileInfo As New IO.FileInfo(FullName2)
                                                Dim iName2 As String = oFileInfo.Name
                                                Try
                                                    ' FileInfo.Name is the file name with its extension,
                                                    ' so each listed word must include the extension.
                                                    If word = iName2 Then
                                                        iseepar = iParam_03.Name
                                                        Try
                                                            oAssyDocname.ComponentDefinition.Parameters.UserParameters.Item(iParam_03.Name).Value = iParam_03.Value
                                                            ' Parameters copied through a comment are marked not
                                                            ' key, unlike in the first step.
                                                            oAssyDocname.ComponentDefinition.Parameters.UserParameters.Item(iParam_03.Name).IsKey = False
                                                        Catch
                                                            oAssyDocname.ComponentDefinition.Parameters.UserParameters.AddByValue(iParam_03.Name, iParam_03.Value, iParam_03.Units)
                                                            oAssyDocname.ComponentDefinition.Parameters.UserParameters.Item(iParam_03.Name).IsKey = False
                                                        End Try
                                                    End If
                                                Catch
                                                    MsgBox("Error: Same parameter with diffrent type > " + iseepar + " Please contact briraRa Services support center....<")
                                                End Try
                                            Else
                                            End If
                                        Next
                                        For Each oRefDoc As Object In oApp.ActiveDocument.AllReferencedDocuments
                                            If oRefDoc.DocumentType = DocumentTypeEnum.kPartDocumentObject Then
                                                Dim oPartDocname As PartDocument = oRefDoc
                                                Dim FullName2 As String = oPartDocname.FullFileName
                                                Dim oFileInfo As New IO.FileInfo(FullName2)
                                                Dim iName2 As String = oFileInfo.Name

                                                Try
                                                    If word = iName2 Then
                                                        iseepar = iParam_03.Name
                                                        Try
                                                            oPartDocname.ComponentDefinition.Parameters.UserParameters.Item(iParam_03.Name).Value = iParam_03.Value
                                                            oPartDocname.ComponentDefinition.Parameters.UserParameters.Item(iParam_03.Name).IsKey = False
                                                        Catch
                                                            oPartDocname.ComponentDefinition.Parameters.UserParameters.AddByValue(iParam_03.Name, iParam_03.Value, iParam_03.Units)
                                                            oPartDocname.ComponentDefinition.Parameters.UserParameters.Item(iParam_03.Name).IsKey = False
                                                        End Try
                                                    End If
                                                Catch
                                                    MsgBox("Error: Same parameter with diffrent type > " + iseepar + " Please contact briraRa Services support center....<")
                                                End Try
                                            Else
                                            End If
                                        Next
                                    Next
                                End If
                            Next
                        Catch
                            MsgBox("Some kind of error")
                        End Try
                    Catch
                        MsgBox("This must be docnaem reference error...")
                    End Try
                End If
                ' Deferred updates and screen updating are switched back on whichever branch ran.
                ' The Update and Update2 calls then recompute the assembly with the new values.
                oApp.AssemblyOptions.DeferUpdate = False
                oApp.ScreenUpdating = True
                oApp.ActiveDocument.Update()
                oApp.ActiveDocument.Update2(True)

                ' Fit the view
                Try
                    Dim oCommand22 As ControlDefinition
                    oCommand22 = oApp.CommandManager.ControlDefinitions.Item("AppSteeringWheelFitWindowCmd")
                    oCommand22.Execute2(True)
                Catch ex As Exception
                    MsgBox("Error camera fit")
                End Try
            Catch ex As Exception
                MsgBox("Error > Link activation has gone wrong. Please contact briraRa Services support center.")
            End Try
        Catch
            MsgBox("briraRa MiniToolbar Error - TB006")
        End Try

    End Sub

    ' Exports the assembly to a single derived part through a temporary iLogic rule.
    Private Sub M_button6_OnClick() Handles M_button6.OnClick
        Dim oApp As Inventor.Application
        oApp = g_inventorApplication
        Try
            If briraRa_Addin_Locker = True Then

                MsgBox("Your Licence Is Not valid.")

            Else
                oApp.ScreenUpdating = False
                Dim oRuleName As String
                oRuleName = "briraRa_FormSHW"
                Dim oText As String
                ' The generated rule builds the target path as the workspace path, a backslash,
                ' the Part Number and ".ipt". For example, Part Number A100 becomes A100.ipt in
                ' the workspace. The rule includes the assembly's work features and sketches,
                ' excludes iMates and parameters, patches no holes, breaks the link to the
                ' assembly, and saves silently.
                oText = "'This code snippet has been generated by briraRa Services Add-on." & vbCrLf &
                    "'It is strictly recommended to avoid any script or text changes by the end user." & vbCrLf &
                    "'briraRa Services warranty can be accepted only for the orginal code created by briraRa Services s.r.o.. " & vbCrLf & vbCrLf &
                    "Imports Inventor.DerivedComponentStyleEnum" & vbCrLf &
                    "Imports Inventor.DerivedComponentOptionEnum" & vbCrLf &
                    "Imports Inventor.DerivedHolePatchEnum" & vbCrLf &
                    "Imports Inventor.DerivedGeometryRemovalEnum" & vbCrLf &
                    "Sub Main()" & vbCrLf &
                    "Try" & vbCrLf &
                    "Dim oProjectManager As DesignProjectManager = ThisApplication.DesignProjectManager" & vbCrLf &
                    "Dim oActiveDesignProject As DesignProject = oProjectManager.ActiveDesignProject" & vbCrLf &
                    "Dim WorkspacePath As String = oActiveDesignProject.WorkspacePath" & vbCrLf &
                    "PART_NUMBER = iProperties.Value(" & Chr(34) & "Project" & Chr(34) & "," & Chr(34) & "Part Number" & Chr(34) & ")" & vbCrLf &
                    "ShrinkwrapFilePath = String.Concat(WorkspacePath, " & Chr(34) & "\" & Chr(34) & " )" & vbCrLf &
                    "ShrinkwrapFileName = String.Concat(ShrinkwrapFilePath, PART_NUMBER, " & Chr(34) & ".ipt" & Chr(34) & " )" & vbCrLf &
                    "Dim oDoc As AssemblyDocument" & vbCrLf &
                    "oDoc = ThisApplication.ActiveDocument" & vbCrLf &
                    "Dim oDef As AssemblyComponentDefinition" & vbCrLf &
                    "oDef = oDoc.ComponentDefinition" & vbCrLf &
                    "Dim oPartDoc As PartDocument = CType(ThisApplication.Documents.Add(DocumentTypeEnum.kPartDocumentObject, , False),PartDocument)" & vbCrLf &
                    "Dim oPartDef As PartComponentDefinition" & vbCrLf &
                    "oPartDef = oPartDoc.ComponentDefinition" & vbCrLf &
                    "Dim oDerivedAssemblyDef As DerivedAssemblyDefinition" & vbCrLf &
                    "oDerivedAssemblyDef = oPartDef.ReferenceComponents.DerivedAssemblyComponents.CreateDefinition(oDoc.FullDocumentName)" & vbCrLf &
                    "oDerivedAssemblyDef.DeriveStyle = kDeriveAsSingleBodyNoSeams" & vbCrLf &
                    "oDerivedAssemblyDef.IncludeAllTopLevelWorkFeatures = kDerivedIncludeAll" & vbCrLf &
                    "oDerivedAssemblyDef.IncludeAllTopLevelSketches = kDerivedIncludeAll" & vbCrLf &
                    "oDerivedAssemblyDef.IncludeAllTopLeveliMateDefinitions = kDerivedExcludeAll" & vbCrLf &
                    "oDerivedAssemblyDef.IncludeAllTopLevelParameters = kDerivedExcludeAll" & vbCrLf &
                    "oDerivedAssemblyDef.ReducedMemoryMode = True" & vbCrLf &
                    "Call oDerivedAssemblyDef.SetHolePatchingOptions(kDerivedPatchNone)" & vbCrLf &
                    "Dim oDerivedAssembly As DerivedAssemblyComponent" & vbCrLf &
                    "oDerivedAssembly = oPartDef.ReferenceComponents.DerivedAssemblyComponents.Add(oDerivedAssemblyDef)" & vbCrLf &
                    "oDerivedAssembly.BreakLinkToFile" & vbCrLf &
                    "ThisApplication.SilentOperation = True" & vbCrLf &
                    "oPartDoc.SaveAs(ShrinkwrapFileName, False)" & vbCrLf &
                    "ThisApplication.SilentOperation = False" & vbCrLf &
                    "oPartDoc.ReleaseReference" & vbCrLf &
                    "Catch" & vbCrLf &
                    "End Try" & vbCrLf &
                    "'briraRa Services End" & vbCrLf &
                    "End Sub"
                Dim oDoc As Document
                oDoc = oApp.ActiveDocument
                Dim aFound As Boolean = False
                Dim oAddIns As ApplicationAddIns = oApp.ApplicationAddIns
                Dim oAddIn As ApplicationAddIn
                Try
                    'Check for the iLogic addin
                    For Each oAddIn In oAddIns
                        If InStr(oAddIn.DisplayName, "iLogic") > 0 Then

                            oAddIn.Activate()
                            oDoc.Activate()
                            ' Get the iLogic automation object.
                            Dim iLogicAuto As Object
                            iLogicAuto = oAddIn.Automation
                            Dim rules As Object
                            rules = iLogicAuto.Rules(oDoc)
                            Try
                                For Each rule In rules
                                    ' Find the rule with the given name
                                    If rule.Name = oRuleName Then
                                        aFound = True
                                        iLogicAuto.GetRule(oDoc, oRuleName).IsActive = False
                                        Exit For
                                    End If
                                Next
                            Catch ex As Exception
                            End Try

                            'Delete the rule if it exists
                            If aFound = True Then
                                Dim iMsgStr As String = "yes"
                                If iMsgStr = "yes" Then
                                    iLogicAuto.DeleteRule(oDoc, oRuleName)
                                Else
                                    MsgBox("Operation cancelled...", _
                                        MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Excitech iLogic")
                                    Exit Sub
                                End If
                            Else
                                'Add, run and delete the rule
                                Try
                                    ' The rule is added, made inactive, run once and then deleted.
                                    ' It uses the same rule name as the form handlers, so a
                                    ' leftover rule from any of them is deleted here instead of
                                    ' running.
                                    iLogicAuto.AddRule(oDoc, oRuleName, oText)
                                    iLogicAuto.GetRule(oDoc, oRuleName).IsActive = False
                                    iLogicAuto.RunRule(oDoc, oRuleName)
                                    iLogicAuto.DeleteRule(oDoc, oRuleName)
                                Catch ex As Exception
                                    MsgBox("Unable to add rule. Please contact briraRa Services support center.")
                                End Try
                            End If
                            Exit For
                        End If
                    Next
                    oApp.ScreenUpdating = True
                    ' This message is shown even when the rule could not be added, right after
                    ' that failure's own message.
                    MsgBox("Export completed ...")
                Catch
                    MsgBox("Unable to Activate iLogic Add-in. Please contact briraRa Services support center.")
                    oApp.ScreenUpdating = True
                End Try
            End If
        Catch
            MsgBox("briraRa MiniToolbar Error - TB006")
        End Try
    End Sub

    ' Fills the drop-down with the names of the iLogic forms of the active document.
    Private Sub M_button7_OnClick() Handles M_button7.OnClick

        Dim oApp As Inventor.Application
        oApp = g_inventorApplication

        Try
            If briraRa_Addin_Locker = True Then

                MsgBox("Your Licence is not valid.")

            Else
                Try
                    ' The list is cleared first. When a leftover rule with the same name makes
                    ' this call only delete that rule, the drop-down stays empty until the next
                    ' call.
                    M_dropDown.Clear()

                    ' The temporary rule writes the form names into the text parameter briraRa_FormList
                    Dim oRuleName As String
                    oRuleName = "briraRa_FormList"
                    Dim oText As String
                    ' The rule deletes any old briraRa_FormList parameter, then recreates it as
                    ' an empty text parameter. It appends "/" plus each form name, so the value
                    ' always starts with "/". The rule casts ThisDoc.Document to AssemblyDocument.
                    oText = "'This code snippet has been generated by briraRa Services Add-on." & vbCrLf &
                    "'It is strictly recommended to avoid any script or text changes by the end user." & vbCrLf &
                    "'briraRa Services warranty can be accepted only for the orginal code created by briraRa Services s.r.o.. " & vbCrLf & vbCrLf &
                    "Try" & vbCrLf & "p = Parameter.Param(" & Chr(34) & "briraRa_FormList" & Chr(34) & ")" & vbCrLf & "p.Delete()" & vbCrLf & _
                    "Catch" & vbCrLf & "End Try" & vbCrLf & _
                    "Dim oDoc As AssemblyDocument = ThisDoc.Document" & vbCrLf & "Dim oDef As AssemblyComponentDefinition = oDoc.ComponentDefinition" & vbCrLf & _
                    "omynewparam = ThisApplication.ActiveDocument.ComponentDefinition.Parameters.UserParameters" & vbCrLf & _
                    "oParam = omynewparam.AddByValue(" & Chr(34) & "briraRa_FormList" & Chr(34) & ", " & Chr(34) & Chr(34) & ", UnitsTypeEnum.kTextUnits)" & vbCrLf & _
                    "Dim onames As String" & vbCrLf &
                        "For Each onames In iLogicForm.FormNames" & vbCrLf &
                        "Parameter(" & Chr(34) & "briraRa_FormList" & Chr(34) & ") = Parameter(" & Chr(34) & "briraRa_FormList" & Chr(34) & ") & " & Chr(34) & "/" & Chr(34) & " & onames" & vbCrLf &
                        "Next" & vbCrLf &
                        "'briraRa Services End"

                    Dim oDoc As Document
                    oDoc = oApp.ActiveDocument
                    Dim aFound As Boolean = False

                    Dim oAddIns As ApplicationAddIns = oApp.ApplicationAddIns
                    Dim oAddIn As ApplicationAddIn
                    Try
                        'Check for the iLogic addin
                        For Each oAddIn In oAddIns
                            If InStr(oAddIn.DisplayName, "iLogic") > 0 Then

                                oAddIn.Activate()
                                oDoc.Activate()
                                ' Get the iLogic automation object.
                                Dim iLogicAuto As Object
                                iLogicAuto = oAddIn.Automation
                                Dim rules As Object
                                rules = iLogicAuto.Rules(oDoc)
                                Try
                                    For Each rule In rules
                                        ' Find the rule with the given name
                                        If rule.Name = oRuleName Then
                                            aFound = True
                                            Exit For
                                        End If
                                    Next
                                Catch ex As Exception
                                End Try

                                'Delete the rule if it exists
                                If aFound = True Then
                                    Dim iMsgStr As String = "yes"
                                    If iMsgStr = "yes" Then
                                        iLogicAuto.DeleteRule(oDoc, oRuleName)
                                    Else
                                        MsgBox("Operation cancelled...", _
                                            MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Excitech iLogic")
                                        Exit Sub
                                    End If
                                Else
                                    'Add and run the rule, read the list and delete the rule
                                    Try
                                        iLogicAuto.AddRule(oDoc, oRuleName, oText)
                                        iLogicAuto.RunRule(oDoc, oRuleName)
                                        Dim iFormListValue As String
                                        ' The value always starts with "/", so splitting gives an
                                        ' empty first item. For example, "/Main/Sizes" gives "",
                                        ' "Main" and "Sizes", three entries with the first one
                                        ' blank. With no forms, the value is empty and a single
                                        ' blank item is added.
                                        iFormListValue = oDoc.ComponentDefinition.Parameters.UserParameters.Item("briraRa_FormList").Value.ToString
                                        Dim strSplitChar As Char
                                        strSplitChar = "/"
                                        Dim strList() As String
                                        strList = iFormListValue.Split(strSplitChar)
                                        For Each strItemI As String In strList
                                            M_dropDown.AddItem(strItemI, "iLogic User-Form")
                                        Next
                                        iLogicAuto.DeleteRule(oDoc, oRuleName)
                                    Catch ex As Exception
                                        MsgBox("Unable to add rule. Please contact briraRa Services support center.")
                                    End Try
                                End If
                                ' Remove the temporary parameter
                                Try
                                    ' The temporary parameter is removed from the active document,
                                    ' which the rule also wrote to, so no trace remains after the
                                    ' list has been read.
                                    For Each iParam_05 As Object In oApp.ActiveDocument.Componentdefinition.Parameters.UserParameters
                                        If iParam_05.Name = "briraRa_FormList" Then
                                            iParam_05.Delete()
                                            Exit For
                                        End If
                                    Next
                                Catch
                                    MsgBox("Unable to delete parameter.")
                                End Try
                                Exit For
                            End If
                        Next
                    Catch
                        MsgBox("Unable to Activate iLogic Add-in. Please contact briraRa Services support center.")

                    End Try
                    M_dropDown(1).ToolTipText = "Please select from following list"
                    ' Clearing the undo list also removes the record of the rule and the parameter
                    ' that were added and deleted.
                    oApp.TransactionManager.ClearAllTransactions() 'because of size
                Catch ex As Exception
                    MsgBox("briraRa error: Unable to compose form list")
                End Try
            End If
        Catch
            MsgBox("briraRa MiniToolbar Error - TB007")
        End Try
    End Sub

#End Region

End Class
End Namespace
