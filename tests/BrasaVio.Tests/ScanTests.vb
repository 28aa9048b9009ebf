Imports System.IO

Public Class ScanTests

    ''' <summary>Puts a card on the stand-in scanner: its image and the fields file.</summary>
    Private Shared Sub Card(ParamArray fields As String())
        ' The fixed folder is deleted and made again, so no file from an earlier card remains.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "brasavio-test-card")
        If Directory.Exists(dir) Then Directory.Delete(dir, True)
        Directory.CreateDirectory(dir)
        ' The 300x180 card image is why PictureBox2 is later expected to be 300 pixels wide.
        Using image As New Bitmap(300, 180)
            Using g As Graphics = Graphics.FromImage(image)
                g.Clear(Color.SteelBlue)
            End Using
            image.Save(Path.Combine(dir, "card.jpg"), Imaging.ImageFormat.Jpeg)
        End Using
        ' Each field is one 'key=value' line.
        File.WriteAllLines(Path.Combine(dir, "card.txt"), fields)
        ' The folder is published in BRASAVIO_SCAN_DIR, which the last test reads back to delete
        ' the image.
        Environment.SetEnvironmentVariable("BRASAVIO_SCAN_DIR", dir)
    End Sub

    Private Shared Function Members() As Long
        Return CLng(StandIn.Scalar("SELECT COUNT(*) FROM [BrasaVio].[dbo].[TBL_MEMBERS]"))
    End Function

    <Fact>
    Public Sub ScannedIdOfAKnownPersonFindsThem()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        frm.txtLname.Text = "Known"
        frm.txtFname.Text = "Kay"
        frm.txtDob.Text = "03/04/1985"
        frm.Button304.PerformClick()
        Dim id As String = frm.txtID.Text
        ' The scanned date 3/4/1985 has no leading zeros, yet it matches the member stored as
        ' 03/04/1985, so that member is shown and none is added.
        Card("type=id", "NameFirst=Kay", "NameLast=Known", "DateOfBirth=3/4/1985")
        frm.Button338.PerformClick()
        Assert.Equal(id, frm.txtID.Text)
        Assert.Equal("(1 of 1)", frm.Label12.Text)
        Assert.Equal(1L, Members())
    End Sub

    <Fact>
    Public Sub ScannedIdOfANewPersonIsAddedWithFaceAndCard()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        ' From the middle name 'Jo' only the initial 'J' is stored as MI.
        Card("type=id", "NameFirst=Nia", "NameMiddle=Jo", "NameLast=Newcomer", "DateOfBirth=7/8/1999", "license=D123", "Address=1 Main St", "City=Town", "State=TX", "Zip=75001")
        frm.Button338.PerformClick()
        Assert.Equal(1L, Members())
        Assert.Equal(1L, CLng(StandIn.Scalar("SELECT COUNT(*) FROM [BrasaVio].[dbo].[TBL_MEMBERS] WHERE LNAME='Newcomer' AND MI='J' AND DRIVERS_LICENSE='D123' AND CITY='Town' AND DOB='7/8/1999' AND PHOTO_1 IS NOT NULL AND PHOTO_2 IS NOT NULL")))
        Assert.True(frm.imgClient2.Visible)
        ' The face is shown 100 pixels wide, while PictureBox2 holds the full 300-pixel card.
        Assert.Equal(100, frm.imgClient2.Image.Width)
        Assert.Equal(300, frm.PictureBox2.Image.Width)
        Assert.Equal(CStr(StandIn.Scalar("SELECT MEMBER_ID FROM [BrasaVio].[dbo].[TBL_MEMBERS]")), frm.txtID.Text)
        Card("type=id", "NameFirst=Other", "NameLast=Card")
        ' Button339 scans only the image, and saving afterwards must leave the face at width 100.
        frm.Button339.PerformClick()
        frm.Button305.PerformClick()
        Assert.Equal("Member saved.", frm.ErrorStatusLabel.Text)
        Assert.Equal(100, frm.imgClient2.Image.Width)
    End Sub

    <Fact>
    Public Sub BusinessCardFillsTheFieldsThroughTheFallback()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        ' For a business card, Email goes to TextBox26 and Phone to TextBox23, and a member is
        ' added with them.
        Card("type=biz", "NameFirst=Bo", "NameLast=Card", "Email=bo@example.org", "Phone=555-0100", "Address=9 Side Rd", "City=Ville", "Company=Acme")
        frm.Button338.PerformClick()
        Assert.Equal("Bo", frm.txtFname.Text)
        Assert.Equal("bo@example.org", frm.TextBox26.Text)
        Assert.Equal("555-0100", frm.TextBox23.Text)
        Assert.Equal(1L, CLng(StandIn.Scalar("SELECT COUNT(*) FROM [BrasaVio].[dbo].[TBL_MEMBERS] WHERE LNAME='Card' AND EMAIL='bo@example.org'")))
    End Sub

    <Fact>
    Public Sub ScanningTheImageOnlyShowsTheCard()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        Card("type=id", "NameFirst=Ima", "NameLast=Ge")
        ' An image-only scan shows the card, leaves Label92 hidden and adds no member.
        frm.Button339.PerformClick()
        Assert.Equal(300, frm.PictureBox2.Image.Width)
        Assert.False(frm.Label92.Visible)
        Assert.Equal(0L, Members())
    End Sub

    <Fact>
    Public Sub ScanRulesForAMissingScannerABadBirthDateAndTheMiddleName()
        StandIn.Fresh()
        Dim frm As Main = StandIn.SignIn()
        Card("type=id", "NameFirst=Di", "NameMiddle=1st", "NameLast=Odd", "DateOfBirth=not a date")
        ' Without card.jpg the scan of Button338 ends in 'Scanner Error'.
        File.Delete(Path.Combine(Environment.GetEnvironmentVariable("BRASAVIO_SCAN_DIR"), "card.jpg"))
        frm.Button338.PerformClick()
        Assert.Equal("Scanner Error", frm.ErrorStatusLabel.Text)
        Card("type=id", "NameFirst=Di", "NameMiddle=1st", "NameLast=Odd", "DateOfBirth=not a date")
        ' A letter middle name 'James' gives the initial 'J' in TextBox24.
        Device.s_mn = "James"
        Device.S_SetFields(frm)
        Assert.Equal("J", frm.TextBox24.Text)
        ' Scanned middle name '1st' leaves TextBox24 empty. The unreadable birth date leaves s_dob
        ' empty, so the member is stored with a NULL DOB.
        frm.Button338.PerformClick()
        Assert.Equal("", Device.s_dob)
        Assert.Equal("", frm.TextBox24.Text)
        Assert.Equal(1L, CLng(StandIn.Scalar("SELECT COUNT(*) FROM [BrasaVio].[dbo].[TBL_MEMBERS] WHERE LNAME='Odd' AND DOB IS NULL")))
    End Sub

End Class
