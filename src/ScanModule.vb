' Drives ID and business-card scanning through the scanner, ID, image and business-card library
' objects held in Device, and copies what they read into the Main form. DL_BZ_SCAN_ID clears the
' shared s_ fields, scans to m_ScanPath and rotates the image, then either hands off to
' DL_EXTRACT_ID or simply shows the image. DL_EXTRACT_ID tries to read the scan as an ID and falls
' back to BZ_EXTRACT_BIZ when detection or processing fails. Both fill the s_ fields, which
' S_SetMinFields and S_SetFields copy to the form. The status label text "Scanner Error" acts as
' the failure signal across these subs, and ResetScanner tears the libraries down and re-runs
' InitSDK after a failure.
Imports System.Drawing.Imaging
Imports System.IO
Module CSSN
    Public Function GetSDKLicense() As String
        Dim strRPString1 As String = "YOUR-SDK-LICENSE-KEY"
        Return strRPString1
    End Function

    ''' <summary>
    ''' Returns value unchanged when it is one of the listed codes (-1 to -14, -20 to -22, -200) and
    ''' 0 otherwise. For example, -7 gives -7, while -15 or any non-negative value gives 0.
    ''' </summary>
    Public Function ScannerError(value As Integer) As Integer
        ScannerError = 0
        Select Case value
            Case -1
                ScannerError = value
            Case -2
                ScannerError = value
            Case -3

                ScannerError = value

            Case -4
                ScannerError = value

            Case -5

                ScannerError = value

            Case -6
                ScannerError = value
            Case -7
                ScannerError = value
            Case -8
                ScannerError = value
            Case -9
                ScannerError = value
            Case -10
                ScannerError = value
            Case -11
                ScannerError = value
            Case -12
                ScannerError = value
            Case -13
                ScannerError = value
            Case -14
                ScannerError = value
            Case -20
                ScannerError = value
            Case -21
                ScannerError = value
            Case -22
                ScannerError = value
            Case -200
                ScannerError = value
            Case Else
                ' no error
        End Select
    End Function

    ''' <summary>
    ''' Applies the same filter to the codes -2 to -23. With no As clause the function returns
    ''' Object, so callers receive a boxed Integer.
    ''' </summary>
    Public Function IdError(value As Integer)
        IdError = 0
        Select Case value
            Case -2
                IdError = value
            Case -3
                IdError = value
            Case -4
                IdError = value
            Case -5
                IdError = value
            Case -6
                IdError = value
            Case -7
                IdError = value
            Case -8
                IdError = value
            Case -9
                IdError = value
            Case -10
                IdError = value
            Case -11
                IdError = value
            Case -12
                IdError = value
            Case -13
                IdError = value
            Case -14
                IdError = value
            Case -15
                IdError = value
            Case -16
                IdError = value
            Case -17
                IdError = value
            Case -18
                IdError = value
            Case -19
                IdError = value
            Case -20
                IdError = value
            Case -21
                IdError = value
            Case -22
                IdError = value
            Case -23
                IdError = value
        End Select
    End Function

    ''' <summary>
    ''' Passes through -100 to -108 and -130 to -132; everything else, including -109, becomes 0.
    ''' </summary>
    Public Function ImageError(value As Integer) As Integer
        ImageError = 0
        Select Case value
            Case -100
                ImageError = value
            Case -101
                ImageError = value
            Case -102
                ImageError = value
            Case -103
                ImageError = value
            Case -104
                ImageError = value
            Case -105
                ImageError = value
            Case -106
                ImageError = value
            Case -107
                ImageError = value
            Case -108
                ImageError = value

            Case -130
                ImageError = value
            Case -131
                ImageError = value
            Case -132
                ImageError = value
        End Select
    End Function

    ''' <summary>
    ''' Passes through only -1 to -5, -11 and -12; every other value becomes 0.
    ''' </summary>
    Public Function ActivationError(value As Integer) As Integer

        ActivationError = 0
        Select Case value

            Case -1
                ActivationError = value
            Case -2
                ActivationError = value
            Case -3
                ActivationError = value
            Case -4
                ActivationError = value
            Case -5
                ActivationError = value
            Case -11
                ActivationError = value
            Case -12
                ActivationError = value

        End Select

    End Function

    ''' <summary>
    ''' Passes through -1 to -8 and -10; -9 and every other value become 0.
    ''' </summary>
    Public Function BizError(value As Integer) As Integer
        BizError = 0
        Select Case value
            Case -1
                BizError = value
            Case -2
                BizError = value
            Case -3
                BizError = value
            Case -4
                BizError = value
            Case -5
                BizError = value
            Case -6
                BizError = value
            Case -7
                BizError = value
            Case -8
                BizError = value
            Case -10
                BizError = value
        End Select
    End Function
End Module

''' <summary>
''' Holds the shared library objects, file paths, state flag and scanned values that every sub below
''' reads and writes.
''' </summary>
Module Device

    ''' <summary>
    ''' InitSDK and the scan subs use these objects without null checks, so these objects and
    ''' mLicense must be assigned before any of those subs runs.
    ''' </summary>
    Public CScanEx As NetScanWex.SLibEx
    Public CScan As NetScanW.SLibEx
    Public ImageEx As NetScanW.CImage
    Public IdData As NetScanW.IdData
    Public IdDataEx As NetScanWex.IdData
    Public CBizScan As NetBizCOM.CBiz
    Public mLicense As String
    Public m_DirPath As String
    ''' <summary>
    ''' ScanToFileEx writes the scan to m_ScanPath and GetImage reads it back from there.
    ''' GetFaceImage reads m_ScanPath and writes the face crop to m_FacePath.
    ''' </summary>
    Public m_ScanPath As String
    Public m_FacePath As String
    ''' <summary>
    ''' m_DLBZFlag is 0 while a scan runs or after a failure re-enables DL_BZ_TIMER, and 1 once ID
    ''' or card fields have been copied to the form.
    ''' </summary>
    Public m_DLBZFlag As Integer
    Public m_DLBZSDKFlag As Integer

    ''' <summary>
    ''' Maps a region name to an integer by an exact StrComp match; any other name gives -1.
    ''' DL_EXTRACT_ID always passes "United States", which gives 0.
    ''' </summary>
    Public Function GetRegionIntValue(region As String) As Integer
        Try
            If (StrComp(region, "United States") = 0) Then
                Return 0
            ElseIf (StrComp(region, "Australia") = 0) Then
                Return 4
            ElseIf (StrComp(region, "Asia") = 0) Then
                Return 5
            ElseIf (StrComp(region, "Canada") = 0) Then
                Return 1
            ElseIf (StrComp(region, "America") = 0) Then
                Return 2
            ElseIf (StrComp(region, "Europe") = 0) Then
                Return 3
            ElseIf (StrComp(region, "Africa") = 0) Then
                Return 7
            Else
                Return -1
            End If
        Catch
            Return -1
        End Try
    End Function


    ''' <summary>
    ''' Initialises the scanner, ID, business-card and image libraries in that order with mLicense.
    ''' It stops at the first library that returns a negative code other than -13, and treats -13 as
    ''' success. An exception also returns False. ResetScanner calls this again after a teardown.
    ''' </summary>
    Public Function InitSDK() As Boolean
        Try
            Dim v_result As Integer

            CScanEx.SetCurrentScannerIndex(13)
            v_result = CScan.InitLibrary(mLicense)
            If (v_result < 0 And v_result <> -13) Then

                ScannerError(v_result)
                Return False
            End If

            v_result = IdData.InitLibrary(mLicense)

            If (v_result < 0 And v_result <> -13) Then

                IdError(v_result)

                Return False
            End If

            v_result = CBizScan.InitBizLibrary(mLicense)
            If (v_result < 0 And v_result <> -13) Then

                BizError(v_result)

                Return False
            End If

            v_result = ImageEx.InitLibrary(mLicense)
            If (v_result < 0 And v_result <> -13) Then

                ImageError(v_result)

                Return False
            End If

            Return True
        Catch
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Returns Nothing for a missing file, for any path containing ".ejpg" anywhere, or when
    ''' loading throws. Image.FromFile keeps the file open until the image is disposed, which
    ''' S_ClearFields does.
    ''' </summary>
    Public Function GetImage(filePath As String) As Image
        Try
            If (File.Exists(filePath) = False) Then
                Return Nothing
            Else
                If (filePath.Contains(".ejpg")) Then
                    Return Nothing
                Else
                    Dim imageResult As Image = Image.FromFile(filePath)
                    Return imageResult
                End If
            End If
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' These fields are the staging area between the library reads and the form. S_ClearFields
    ''' empties them at the start of each scan, so any field a reader leaves unset stays blank.
    ''' </summary>
    Public s_ln As String = ""
    Public s_mn As String = ""
    Public s_fn As String = ""
    Public s_dob As String = ""
    Public s_addr As String = ""
    Public s_city As String = ""
    Public s_state As String = ""
    Public s_zip As String = ""
    Public s_email As String = ""
    Public s_id As String = ""
    Public s_tel As String = ""
    Public s_img1 As Image = Nothing
    Public s_img2 As Image = Nothing

    ''' <summary>
    ''' Disposing the images before setting them to Nothing releases the file handles that
    ''' Image.FromFile holds on m_ScanPath and m_FacePath.
    ''' </summary>
    Public Sub S_ClearFields()
        s_ln = ""
        s_mn = ""
        s_fn = ""
        s_dob = ""
        s_addr = ""
        s_city = ""
        s_state = ""
        s_zip = ""
        s_email = ""
        s_id = ""
        s_tel = ""

        If (s_img1 IsNot Nothing) Then
            s_img1.Dispose()
        End If
        If (s_img2 IsNot Nothing) Then
            s_img2.Dispose()
        End If

        s_img1 = Nothing
        s_img2 = Nothing
    End Sub


    ''' <summary>
    ''' Copies only the first name, last name and date of birth; DL_EXTRACT_ID calls this just
    ''' before Button16_Click.
    ''' </summary>
    Public Sub S_SetMinFields(obj As Main)
        obj.txtFname.Text = s_fn
        obj.txtLname.Text = s_ln
        obj.txtDob.Text = s_dob

    End Sub

    Public Sub S_SetFields(obj As Main)
        ' Any failure stops the copy midway and is swallowed, leaving the fields set so far in
        ' place.
        Try
            obj.txtFname.Text = s_fn


            ' The middle name is cut to its first character and shown only if that character is a
            ' letter: "Jane" shows "J", while "-x" shows blank. s_mn itself keeps the cut value.
            If s_mn.Trim.Length > 0 Then
                s_mn = s_mn.Substring(0, 1)
                If Char.IsLetter(s_mn.Chars(s_mn.Length - 1)) Then
                    obj.TextBox24.Text = s_mn
                Else
                    obj.TextBox24.Text = ""
                End If
            Else
                obj.TextBox24.Text = ""
            End If
            obj.txtLname.Text = s_ln
            obj.txtDob.Text = s_dob
            obj.TextBox3.Text = s_id
            obj.TextBox23.Text = s_tel
            obj.TextBox26.Text = s_email
            obj.TextBox8.Text = s_addr
            obj.TextBox10.Text = s_city
            obj.TextBox11.Text = s_state
            obj.TextBox12.Text = s_zip
            ' The date field is set to today in MM/dd/yyyy form.
            Dim tdy As String = Date.Now.ToString("MM/dd/yyyy")
            obj.MaskedTextBox3.Text = tdy

            ' The form receives a new Bitmap copy, so disposing s_img2 later in S_ClearFields does
            ' not affect the picture shown.
            If (s_img2 IsNot Nothing) Then
                obj.PictureBox2.Image = New Bitmap(s_img2)
                obj.Label92.Visible = False
            Else
                obj.PictureBox2.Image = Nothing
                obj.Label92.Visible = True
            End If

            ' Without a face image, imgClient is shown in place of imgClient2.
            If (s_img1 IsNot Nothing) Then
                obj.imgClient2.Image = New Bitmap(s_img1)
                obj.imgClient.Visible = False
                obj.imgClient2.Visible = True
            Else
                obj.imgClient2.Image = Nothing
                obj.imgClient.Visible = True
                obj.imgClient2.Visible = False
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' With i = 0 the full flow runs: clear the track, scan, then extract ID data. Any other i only
    ''' scans and shows the image.
    ''' </summary>
    Public Sub DL_BZ_SCAN_ID(obj As Main, Optional i As Integer = 0)

        Try
            obj.ErrorStatusLabel.Text = "Scan in progress..."

            If i = 0 Then
                obj.ClearTrack()
                obj.ErrorStatusLabel.Text = "Scan in progress..."
            End If


            ' Clearing here also disposes the previous images, so DL_EXTRACT_ID starts from empty
            ' fields.
            S_ClearFields()

            obj.PictureBox2.Image = Nothing




            ' The timer stays off during the scan. It is turned back on by ResetScanner, by the
            ' failure paths in DL_EXTRACT_ID, or at the end of the i <> 0 path.
            obj.DL_BZ_TIMER.Enabled = False
            m_DLBZFlag = 0

            If CScan.IsScannerValid = 1 Then
                ' Calibration runs only when the scanner reports that it is needed.
                If CScan.IsNeedCalibration = 1 Then
                    CScanEx.CalibrateScannerEx()
                End If

                CScan.ScanHeight = -1
                CScan.ScanWidth = -1
                CScan.Resolution = 300

                Try
                    ' Opens and closes the scan file once. Any exception, such as a missing file,
                    ' is ignored and scanning goes on.
                    Dim fs As System.IO.FileStream = New System.IO.FileStream(m_ScanPath,
    System.IO.FileMode.Open, System.IO.FileAccess.Read)
                    fs.Close()

                Catch
                End Try

                Dim nResult As Integer

                nResult = CScan.ScanToFileEx(m_ScanPath)
                If nResult < 0 Then
                    ScannerError(nResult)
                    obj.ErrorStatusLabel.Text = "Scanner Error"
                    ResetScanner()
                Else
                    ' The scan is rotated in place at m_ScanPath; a negative result is reported
                    ' and reset like a scan failure.
                    nResult = ImageEx.RotateImage("", 0, 0, m_ScanPath)
                    If nResult < 0 Then
                        ImageError(nResult)
                        obj.ErrorStatusLabel.Text = "Scanner Error"
                        ResetScanner()
                    Else

                    End If
                End If
                ' nResult holds the scan's negative code if scanning failed, or the rotation's
                ' result otherwise, so this block runs only when both steps succeeded.
                If nResult >= 0 Then
                    If i = 0 Then
                        s_img2 = GetImage(m_ScanPath)
                        keyFlag = 99
                        DL_EXTRACT_ID(obj)
                    Else
                        obj.Label92.Visible = False
                        s_img2 = GetImage(m_ScanPath)
                        ' If GetImage returned Nothing, New Bitmap throws and the outer Catch
                        ' reports a scanner error and resets.
                        obj.PictureBox2.Image = New Bitmap(s_img2)
                        Application.DoEvents()
                        obj.Label8.Text = ""
                        obj.Label8.Visible = False

                        obj.DL_BZ_TIMER.Enabled = True
                        m_DLBZFlag = 0

                    End If

                End If
            Else

                ' An invalid scanner is reported and reset the same way as a failed scan.
                obj.ErrorStatusLabel.Text = "Scanner Error"
                ResetScanner()

            End If
        Catch
            obj.ErrorStatusLabel.Text = "Scanner Error"
            ResetScanner()

        End Try
    End Sub

    ''' <summary>
    ''' Reads ID fields from the last scan. If detection or state processing fails, it falls back to
    ''' reading the scan as a business card. In each path, success means the status label does not
    ''' read "Scanner Error", which only BZ_EXTRACT_BIZ or ResetScanner would have set since the
    ''' scan began.
    ''' </summary>
    Public Sub DL_EXTRACT_ID(obj As Main)


        Try
            Dim idDetectResult As Integer = -1
            Dim selectedrg As String = "United States"
            Dim sdkResult As Integer
            ' The detection order is set from "United States" (0). A negative result passes
            ' through IdError, and detection still continues.
            sdkResult = IdDataEx.RegionSetDetectionSequence(GetRegionIntValue(selectedrg), -1, -1, -1, -1, -1, -1)
            If (sdkResult < 0) Then
                IdError(sdkResult)

            End If
            ' A non-negative result is the detected state, which is passed on to ProcState and
            ' GetFaceImage.
            idDetectResult = IdData.AutoDetectState("")


            If idDetectResult < 0 Then
                IdError(idDetectResult)

                BZ_EXTRACT_BIZ(obj)
                If obj.ErrorStatusLabel.Text <> "Scanner Error" Then
                    m_DLBZFlag = 1
                    S_SetMinFields(obj)
                    Application.DoEvents()

                    obj.Button16_Click(Nothing, Nothing)
                    ' AutoAdd runs only when no profile was found. All fields are filled only when
                    ' AutoAdd then returned False.
                    If profileCount = 0 AndAlso AutoAdd() = False Then
                        S_SetFields(obj)
                    End If
                Else
                    obj.DL_BZ_TIMER.Enabled = True
                    m_DLBZFlag = 0
                End If


            Else
                sdkResult = IdData.ProcState("", idDetectResult)
                If (sdkResult < 0) Then
                    IdError(sdkResult)

                    BZ_EXTRACT_BIZ(obj)
                    If obj.ErrorStatusLabel.Text <> "Scanner Error" Then
                        m_DLBZFlag = 1
                        S_SetMinFields(obj)
                        Application.DoEvents()

                        obj.Button16_Click(Nothing, Nothing)
                        If profileCount = 0 AndAlso AutoAdd() = False Then
                            S_SetFields(obj)
                        End If
                    Else

                        obj.DL_BZ_TIMER.Enabled = True
                        m_DLBZFlag = 0

                    End If
                Else

                    sdkResult = IdData.RefreshData()



                    s_fn = IdData.NameFirst
                    s_mn = IdData.NameMiddle
                    s_ln = IdData.NameLast
                    s_id = IdData.license
                    Try
                        ' Convert.ToDateTime parses with the current culture. An unparsable date
                        ' leaves s_dob blank instead of aborting the read.
                        s_dob = Convert.ToDateTime(IdData.DateOfBirth).ToString("MM/dd/yyyy")
                    Catch
                        s_dob = ""
                    End Try

                    s_addr = IdData.Address

                    s_city = IdData.City

                    s_state = IdData.State

                    s_zip = IdData.Zip


                    Try
                        Dim fs As System.IO.FileStream = New System.IO.FileStream(m_FacePath,
    System.IO.FileMode.Open, System.IO.FileAccess.Read)
                        fs.Close()

                    Catch
                    End Try


                    ' A failed face crop only leaves s_img1 as Nothing, which S_SetFields then
                    ' shows by making imgClient visible.
                    sdkResult = IdData.GetFaceImage(m_ScanPath, m_FacePath, idDetectResult)


                    If (sdkResult < 0) Then
                        IdError(sdkResult)
                    Else
                        s_img1 = GetImage(m_FacePath)

                    End If

                    If obj.ErrorStatusLabel.Text <> "Scanner Error" Then
                        m_DLBZFlag = 1

                        S_SetMinFields(obj)
                        Application.DoEvents()

                        obj.Button16_Click(Nothing, Nothing)
                        If profileCount = 0 AndAlso AutoAdd() = False Then
                            S_SetFields(obj)
                        End If
                    Else
                        obj.DL_BZ_TIMER.Enabled = True
                        m_DLBZFlag = 0
                    End If
                End If


            End If
        Catch
            ' Any exception re-enables the timer and resets the flag, just like the failure
            ' branches above.
            obj.DL_BZ_TIMER.Enabled = True
            m_DLBZFlag = 0
        End Try
    End Sub

    ''' <summary>
    ''' Fills the s_ fields from a business-card read of the last scan. A negative result other than
    ''' -13 sets "Scanner Error", resets the libraries and exits. An exception is swallowed without
    ''' changing the label, so DL_EXTRACT_ID carries on as it would after success.
    ''' </summary>
    Private Sub BZ_EXTRACT_BIZ(obj As Main)

        Try
            Dim nResult As Integer
            Dim szFirstName As String = ""
            Dim szMiddleName As String = ""
            Dim szLastName As String = ""
            Dim szCompany As String = ""
            Dim szDepartment As String = ""
            Dim szJobTitle As String = ""
            Dim szPhoneWork As String = ""
            Dim szEmail As String = ""
            Dim szAddress1 As String = ""
            Dim szAddress2 As String = ""
            Dim szCity As String = ""
            Dim szState As String = ""
            Dim szZip As String = ""
            Dim szCountry As String = ""
            Dim szTitle As String = ""
            nResult = CBizScan.ProcessBizCard("")
            If (nResult < 0) And (nResult <> -13) Then

                BizError(nResult)

                obj.ErrorStatusLabel.Text = "Scanner Error"
                ResetScanner()

                Exit Sub
            End If

            ' Each GetBizData call fills one ByRef string, selected by its first argument;
            ' afterwards only the filled strings are used, not nResult.
            nResult = CBizScan.GetBizData(16, 0, szCompany, szTitle)
            nResult = CBizScan.GetBizData(5, 0, szFirstName, szTitle)

            nResult = CBizScan.GetBizData(6, 0, szMiddleName, szTitle)

            nResult = CBizScan.GetBizData(7, 0, szLastName, szTitle)

            nResult = CBizScan.GetBizData(0, 0, szPhoneWork, szTitle)

            nResult = CBizScan.GetBizData(1, 0, szDepartment, szTitle)

            nResult = CBizScan.GetBizData(2, 0, szEmail, szTitle)

            nResult = CBizScan.GetBizData(3, 0, szAddress2, szTitle)

            nResult = CBizScan.GetBizData(10, 0, szJobTitle, szTitle)

            nResult = CBizScan.GetBizData(11, 0, szAddress1, szTitle)

            nResult = CBizScan.GetBizData(12, 0, szCity, szTitle)

            nResult = CBizScan.GetBizData(13, 0, szState, szTitle)

            nResult = CBizScan.GetBizData(14, 0, szZip, szTitle)
            nResult = CBizScan.GetBizData(15, 0, szCountry, szTitle)

            ' Only the name, phone, email, first address line, city, state and zip reach the s_
            ' fields. s_id and s_dob stay blank from S_ClearFields.
            s_fn = szFirstName
            s_mn = szMiddleName
            s_ln = szLastName

            s_tel = szPhoneWork
            s_email = szEmail
            s_addr = szAddress1
            s_city = szCity
            s_state = szState
            s_zip = szZip

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Unloads the scanner and business-card libraries, turns DL_BZ_TIMER back on through the
    ''' form's default instance Main, then runs InitSDK again to reload all four libraries.
    ''' </summary>
    Private Sub ResetScanner()
        CScanEx.UnInit()
        CBizScan.UnInitBizLibrary()
        Main.DL_BZ_TIMER.Enabled = True
        InitSDK()
    End Sub

End Module
