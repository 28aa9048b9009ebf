' Stand-in for the ID-scanner SDK (NetScanW, NetScanWex, NetBizCOM), a device library that can't be had.
' The "card on the scanner" is the folder named by the environment variable BRASAVIO_SCAN_DIR:
' card.jpg (the card image) and card.txt (name=value lines: type=id or type=biz, then the fields).
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.IO

Namespace NetScanW
    Friend Module Card
        Public Function Folder() As String
            Return If(Environment.GetEnvironmentVariable("BRASAVIO_SCAN_DIR"), "")
        End Function
        Public Function ImagePath() As String
            Return Path.Combine(Folder(), "card.jpg")
        End Function
        Public Function Fields() As Dictionary(Of String, String)
            Dim d As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim f As String = Path.Combine(Folder(), "card.txt")
            If File.Exists(f) Then
                For Each line As String In File.ReadAllLines(f)
                    Dim p As Integer = line.IndexOf("="c)
                    If p > 0 Then d(line.Substring(0, p).Trim()) = line.Substring(p + 1).Trim()
                Next
            End If
            Return d
        End Function
        Public Function Field(d As Dictionary(Of String, String), name As String) As String
            Dim v As String = ""
            If d.TryGetValue(name, v) Then Return v
            Return ""
        End Function
    End Module

    Public Class SLibEx
        Public Property ScanHeight As Integer
        Public Property ScanWidth As Integer
        Public Property Resolution As Integer
        Public Function InitLibrary(license As String) As Integer
            Return 0
        End Function
        Public Function IsScannerValid() As Integer
            Return If(File.Exists(Card.ImagePath()), 1, 0)
        End Function
        Public Function IsNeedCalibration() As Integer
            Return 0
        End Function
        Public Function ScanToFileEx(target As String) As Integer
            If Not File.Exists(Card.ImagePath()) Then Return -1
            File.Copy(Card.ImagePath(), target, True)
            Return 0
        End Function
    End Class

    Public Class CImage
        Public Function InitLibrary(license As String) As Integer
            Return 0
        End Function
        Public Function RotateImage(source As String, angle As Integer, mode As Integer, target As String) As Integer
            ' This stub never rotates or writes an image: source, angle and mode are ignored, and
            ' it returns 0 only when a file already exists at target, else -1, whereas the SDK
            ' call is for producing the rotated image at target.
            Return If(File.Exists(target), 0, -1)
        End Function
    End Class

    Public Class IdData
        Private values As New Dictionary(Of String, String)
        Public Function InitLibrary(license As String) As Integer
            Return 0
        End Function
        Public Function AutoDetectState(fileName As String) As Integer
            Return If(Card.Field(Card.Fields(), "type").ToLower() = "id", 0, -2)
        End Function
        Public Function ProcState(fileName As String, state As Integer) As Integer
            values = Card.Fields()
            Return 0
        End Function
        Public Function RefreshData() As Integer
            values = Card.Fields()
            Return 0
        End Function
        Public ReadOnly Property NameFirst As String
            Get
                Return Card.Field(values, "NameFirst")
            End Get
        End Property
        Public ReadOnly Property NameMiddle As String
            Get
                Return Card.Field(values, "NameMiddle")
            End Get
        End Property
        Public ReadOnly Property NameLast As String
            Get
                Return Card.Field(values, "NameLast")
            End Get
        End Property
        Public ReadOnly Property license As String
            Get
                Return Card.Field(values, "license")
            End Get
        End Property
        Public ReadOnly Property DateOfBirth As String
            Get
                Return Card.Field(values, "DateOfBirth")
            End Get
        End Property
        Public ReadOnly Property Address As String
            Get
                Return Card.Field(values, "Address")
            End Get
        End Property
        Public ReadOnly Property City As String
            Get
                Return Card.Field(values, "City")
            End Get
        End Property
        Public ReadOnly Property State As String
            Get
                Return Card.Field(values, "State")
            End Get
        End Property
        Public ReadOnly Property Zip As String
            Get
                Return Card.Field(values, "Zip")
            End Get
        End Property
        ''' <summary>Writes the left third of the card image (where an ID card has its photo) to facePath.</summary>
        Public Function GetFaceImage(scanPath As String, facePath As String, state As Integer) As Integer
            Try
                Using card As New Bitmap(scanPath)
                    Using face As Bitmap = card.Clone(New Rectangle(0, 0, Math.Max(1, card.Width \ 3), card.Height), card.PixelFormat)
                        face.Save(facePath, Imaging.ImageFormat.Jpeg)
                    End Using
                End Using
                Return 0
            Catch
                Return -3
            End Try
        End Function
    End Class
End Namespace

Namespace NetScanWex
    Public Class SLibEx
        ''' <summary>
        ''' The index is ignored here, so with this stub there is only ever the one card folder to
        ''' scan, whereas the SDK uses this call to pick among attached scanners.
        ''' </summary>
        Public Sub SetCurrentScannerIndex(index As Integer)
        End Sub
        Public Function CalibrateScannerEx() As Integer
            Return 0
        End Function
        Public Function UnInit() As Integer
            Return 0
        End Function
    End Class

    Public Class IdData
        Public Function RegionSetDetectionSequence(r1 As Integer, r2 As Integer, r3 As Integer, r4 As Integer, r5 As Integer, r6 As Integer, r7 As Integer) As Integer
            Return 0
        End Function
    End Class
End Namespace

Namespace NetBizCOM
    Public Class CBiz
        Private values As New Dictionary(Of String, String)
        Public Function InitBizLibrary(license As String) As Integer
            Return 0
        End Function
        Public Function UnInitBizLibrary() As Integer
            Return 0
        End Function
        Public Function ProcessBizCard(fileName As String) As Integer
            values = NetScanW.Card.Fields()
            Return If(NetScanW.Card.Field(values, "type").ToLower() = "biz", 0, -2)
        End Function
        ''' <summary>Field numbers: 0 work phone, 1 department, 2 e-mail, 3 address 2, 5 first, 6 middle, 7 last name,
        ''' 10 job title, 11 address, 12 city, 13 state, 14 zip, 15 country, 16 company.</summary>
        Public Function GetBizData(field As Integer, index As Integer, ByRef value As String, ByRef title As String) As Integer
            Dim names As String() = {"Phone", "Department", "Email", "Address2", "", "NameFirst", "NameMiddle", "NameLast", "", "", "JobTitle", "Address", "City", "State", "Zip", "Country", "Company"}
            If field < 0 OrElse field >= names.Length OrElse names(field) = "" Then Return -1
            value = NetScanW.Card.Field(values, names(field))
            Return value.Length
        End Function
    End Class
End Namespace
