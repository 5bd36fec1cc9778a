''' <summary>
''' Decodes an uppercased licence string into fixed-position fields, checks them against a one-digit
''' checksum, and answers queries about product, licence count, demo expiry and property bits.
''' CheckLicence or extract_lizinfo must run first: each resets PROPERTYLEN from the licence length,
''' calls Decode (which uses DeScramble and the arrCrypt tables), and passes the whole decoded
''' string to every field property, which keeps only its own slice. For demo licences, a first-use
''' date is stored in the per-user VB settings store under a section named by the licence string,
''' and Expired later compares it with today.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Friend Class HILicence
    ''' <summary>
    ''' Length of the trailing properties field; CheckLicence and extract_lizinfo set it to licence
    ''' length minus 15, so an 18-character licence gives 3, and CheckNo, Decode and
    ''' PropertiesAsBool all depend on it.
    ''' </summary>
    Private PROPERTYLEN As Integer = 3

    Private privLicenceString As String
    Private privProductID As String
    Private privCheckNo As String
    Private privLicNo As String
    Private privDemo As String
    Private privProperties As String
    Private privNoOfLicences As String
    Private privComputername As String
    Private privDummy As String
    Private arrByte() As Byte
    Private arrB36(35) As Byte
    ''' <summary>
    ''' Two substitution rows indexed by character code up to 90: row 1 is the fixed table filled in
    ''' New, row 2 reverses the order within digits and within letters; unset codes map to 0.
    ''' </summary>
    Private arrCrypt(4, 90) As Byte
    Private privCustomer As String
    Private arrRND() As Byte
    Private arrSCRBYTE() As Byte

    Friend Property Licencestring() As String
        Get
            Licencestring = privLicenceString
        End Get
        Set(ByVal Value As String)
            privLicenceString = Value
        End Set
    End Property


    Friend Property ProductID() As String
        Get
            ProductID = privProductID
        End Get
        Set(ByVal Value As String)
            ' Like the other field setters, receives the whole decoded licence and keeps only its
            ' own slice, here positions 6 to 9; any character outside 0-9/A-Z raises 6002.
            privProductID = UCase(Mid(Value, 6, 4))
            If nib(privProductID) Then Err.Raise(6002, "ProductID", "ProductID invalid")
        End Set
    End Property

    Friend Property CheckNo() As String
        Get
            CheckNo = privCheckNo
        End Get
        Set(ByVal Value As String)
            ' The checksum character sits just before the properties, e.g. position 15 of an
            ' 18-character licence with PROPERTYLEN 3.
            privCheckNo = Mid(Value, Len(Value) - PROPERTYLEN, 1)
        End Set
    End Property

    Friend Property LicNo() As String
        Get
            LicNo = privLicNo
        End Get
        Set(ByVal Value As String)
            privLicNo = UCase(Mid(Value, 5, 1))
            If nib(privLicNo) Then Err.Raise(6001, "LicNo", "LicNo out of range")
        End Set
    End Property

    Private Property demo() As String
        Get
            demo = privDemo
        End Get
        Set(ByVal Value As String)
            ' Position 10; "0" means a full licence, any other base-36 digit is the trial length
            ' in weeks.
            privDemo = UCase(Mid(Value, 10, 1))
        End Set
    End Property

    Friend Property NoOfLicences() As String
        Get
            NoOfLicences = privNoOfLicences
        End Get
        Set(ByVal Value As String)
            privNoOfLicences = UCase(Mid(Value, 11, 2))
        End Set
    End Property

    Friend Property computername() As String
        Get
            computername = privComputername
        End Get
        Set(ByVal Value As String)
            privComputername = UCase(Mid(Value, 13, 2))
        End Set
    End Property

    Friend Property customer() As String
        Get
            customer = privCustomer
        End Get
        Set(ByVal Value As String)
            privCustomer = UCase(Mid(Value, 1, 4))
        End Set
    End Property

    Friend Property properties() As String
        Get
            properties = privProperties
        End Get
        Set(ByVal Value As String)
            ' The last PROPERTYLEN characters, read as a base-36 bit field by PropertiesAsLong.
            privProperties = UCase(Microsoft.VisualBasic.Right(Value, PROPERTYLEN))
        End Set
    End Property

    ''' <summary>
    ''' Returns True only if the decoded product ID matches vProductID (when checkprodid is set) and
    ''' the stored check digit matches the one recomputed from the other fields; any raised error
    ''' lands on L0 and yields False.
    ''' </summary>
    Friend Function CheckLicence(Optional ByVal vlic As String = Nothing, Optional ByVal vProductID As String = Nothing, Optional ByVal checkprodid As Boolean = True) As Boolean
        Dim i As Integer
        Dim s As String
        Dim vv As String
        Dim slic As String
        Dim d As Double
        Dim vldate As Date

        On Error GoTo L0
        If vlic.Length < 4 Then
            Return False
        End If

        If Not IsNothing(vlic) Then
            Licencestring = UCase(vlic)
        Else
            Return False
        End If
        ' Layout is 14 fixed characters, one check digit, then the properties, so the properties
        ' take whatever length exceeds 15.
        PROPERTYLEN = Licencestring.Length - 15

        slic = Decode(Licencestring)

        ProductID = slic
        If checkprodid Then
            ' Shorter expected IDs are zero-padded on the left, e.g. "12" becomes "0012", before
            ' the case-insensitive compare.
            If Len(vProductID) < 4 Then
                vProductID = vProductID.PadLeft(4, "0"c)
            End If
            If ProductID <> UCase(vProductID) Then Return False
        End If
        CheckNo = slic
        LicNo = slic
        demo = slic
        NoOfLicences = slic
        computername = slic
        customer = slic

        properties = slic
        'kontrolle
        s = customer & LicNo & ProductID & demo & NoOfLicences & computername & properties

        ' Multiplies the character codes of every field except CheckNo; the order of concatenation
        ' does not change the product.
        d = 1
        For i = 1 To Len(s)
            d = d * Asc(Mid(s, i, 1))
        Next

        ' Four integer digits, the point and 13 decimals, so character 16 taken next is the 11th
        ' decimal digit of ln(d·√2).
        vv = Format(Math.Log(d * System.Math.Sqrt(2)), "0000.0000000000000")
        vv = Mid(vv, 16, 1)
        If CheckNo = vv Then

            ' On the first successful check of a demo licence, today is stored as the start date
            ' unless a date already exists.
            If isDemo() Then
                ' if last date does exist
                If Not GetSettingLicenceDate(vldate) Then
                    SaveSettingLicenceDate(Microsoft.VisualBasic.Now)
                End If
            End If

            Return True '"Seriennumer OK !"
        Else
            Return False
        End If

' Reached through On Error, including the 6001 and 6002 errors raised by the LicNo and ProductID
' setters.
L0:
        Return False
    End Function

    ''' <summary>
    ''' True as soon as any character is not 0-9 or A-Z; an empty string returns False.
    ''' </summary>
    Private Function nib(ByVal str As String) As Boolean
        Dim i As Integer
        Dim s As String
        For i = 1 To Len(str)
            s = Mid(str, i, 1)
            If (s >= "0" And s <= "9") Or (s >= "A" And s <= "Z") Then

            Else
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Keeps the first four characters as they are, descrambles the rest, pushes each through both
    ''' arrCrypt rows, then swaps one character back into the checksum slot.
    ''' </summary>
    Private Function Decode(ByVal licstr As String) As String
        Dim s As String
        Dim exch As String
        Dim PROP_POS As Integer
        Dim last As Integer
        Dim segmod As Integer
        Dim i As Integer

        If licstr.Length < 4 Then
            Return ""
        End If

        Try
            ' Sized to the licence length so indices 5..Len can be used directly.
            ReDim arrByte(Len(licstr))

            ' Kundennummer 4 zeichen dan retten
            customer = licstr
            ' Only the part after the customer is scrambled.
            licstr = customer & DeScramble(Mid(licstr, 5, Len(licstr) - 5 + 1))

            'costumer name rein
            s = customer
            ' Seed for both the table order and the swap position, e.g. "ABCD" gives 1+65+66+67+68
            ' = 267.
            segmod = 1
            For i = 1 To Len(s)
                segmod = segmod + Asc(Mid(s, i, 1))
            Next i

            ' Wieviel Bytes wurden von der Licenz unterschlagen
            Select Case (segmod Mod 2)
                ' Even sums apply row 2 then row 1, odd sums row 1 then row 2; 267 is odd.
                Case 0
                    'geraden byte
                    For i = 5 To Len(licstr)
                        arrByte(i) = arrCrypt(2, Asc(Mid(licstr, i, 1)))
                        arrByte(i) = arrCrypt(1, arrByte(i))
                    Next i
                Case 1
                    'ungeraden byte
                    For i = 5 To Len(licstr)
                        arrByte(i) = arrCrypt(1, Asc(Mid(licstr, i, 1)))
                        arrByte(i) = arrCrypt(2, arrByte(i))
                    Next i
            End Select
            'arrByte erstellen

            'ascii-charakter erstellen
            s = ""
            For i = 5 To Len(licstr)
                s = s & Chr(arrByte(i))
            Next i

            ' Modulo berechnung
            PROP_POS = ((segmod) Mod Len(s)) + 1

            ' properties vertauschen
            last = Len(s) - PROPERTYLEN

            ' For "ABCD" and 14 characters after it, PROP_POS = 267 Mod 14 + 1 = 2 and last = 14 -
            ' 3 = 11, so full positions 6 and 15 are exchanged.
            exch = Mid(s, PROP_POS, 1)
            Mid(s, PROP_POS, 1) = Mid(s, last, 1)
            Mid(s, last, 1) = exch
            Decode = customer & s

        Catch ex As System.Exception
            ' Failures, such as a character code above 90 indexing past arrCrypt, give an empty
            ' result, which later fails the field checks.
            Return ""
        End Try
    End Function

  
    Friend Sub New()
        Dim i As Integer
        arrCrypt(1, 48) = 80
        arrCrypt(1, 49) = 75
        arrCrypt(1, 50) = 77
        arrCrypt(1, 51) = 76
        arrCrypt(1, 52) = 78
        arrCrypt(1, 53) = 79
        arrCrypt(1, 54) = 84
        arrCrypt(1, 55) = 74
        arrCrypt(1, 56) = 81
        arrCrypt(1, 57) = 83
        arrCrypt(1, 65) = 82
        arrCrypt(1, 66) = 86
        arrCrypt(1, 67) = 87
        arrCrypt(1, 68) = 85
        arrCrypt(1, 69) = 88
        arrCrypt(1, 70) = 90
        arrCrypt(1, 71) = 89
        arrCrypt(1, 72) = 73
        arrCrypt(1, 73) = 72
        arrCrypt(1, 74) = 55
        arrCrypt(1, 75) = 49
        arrCrypt(1, 76) = 51
        arrCrypt(1, 77) = 50
        arrCrypt(1, 78) = 52
        arrCrypt(1, 79) = 53
        arrCrypt(1, 80) = 48
        arrCrypt(1, 81) = 56
        arrCrypt(1, 82) = 65
        arrCrypt(1, 83) = 57
        arrCrypt(1, 84) = 54
        arrCrypt(1, 85) = 68
        arrCrypt(1, 86) = 66
        arrCrypt(1, 87) = 67
        arrCrypt(1, 88) = 69
        arrCrypt(1, 89) = 71
        arrCrypt(1, 90) = 70

        ' 0-9 und A-Z für GetLicencestring
        For i = Asc("0") To Asc("9")
            arrB36(i - Asc("0")) = i
        Next i
        For i = Asc("A") To Asc("Z")
            arrB36(i - Asc("A") + 10) = i
        Next i

        'TabelleCript beschreiben
        '0-9 NICHT zu --> A-Z
        For i = Asc("0") To Asc("9")
            ' Reverses the digits, '0' to '9' and '9' to '0'; the letter loop below does the same
            ' for A-Z.
            arrCrypt(2, i) = 57 - i + 48
        Next i

        For i = Asc("A") To Asc("Z")
            arrCrypt(2, i) = 90 - i + 65
        Next i
    End Sub

    ''' <summary>
    ''' Reads digits as 0-9 and every other character as its code minus 55, so 'A' is 10 and 'Z' is
    ''' 35; e.g. "1A" gives 1·36 + 10 = 46.
    ''' </summary>
    Friend Function B36ToDez(ByVal vB36 As String) As Long
        Dim vv As Long
        Dim s As String
        Dim i As Integer
        Dim p As Integer
        ' Reallocates the shared arrByte, discarding what Decode left there, and limits input to
        ' 35 characters.
        ReDim arrByte(35)

        For i = 1 To Len(vB36)
            s = Mid(vB36, i, 1)
            If (s >= "0" And s <= "9") Then
                arrByte(i) = Asc(s) - 48
            Else
                arrByte(i) = Asc(s) - 55
            End If
        Next i

        ' Konvertierung
        p = 0
        For i = Len(vB36) To 1 Step -1
            vv = vv + arrByte(i) * (36 ^ p)
            p = p + 1
        Next i
        Return vv
    End Function

    Friend Function GetNoOfLicences() As Long
        GetNoOfLicences = B36ToDez(NoOfLicences)
    End Function

    ''' <summary>
    ''' Full licences never expire; a demo licence counts as expired when no start date is stored,
    ''' when more than weeks·7 days have passed in either direction, or on any error.
    ''' </summary>
    Friend Function Expired() As Boolean
        Dim lastdate As Date
        Dim ddiff As Long

        On Error GoTo L0

      
        If Not isDemo() Then
            ' is NO Demolicence then returns always false
            Return False
        End If

        ' check last Licencedate
        If Not GetSettingLicenceDate(lastdate) Then
            ' No LastDate -> 1. Run
            Return True
        End If
        ' calculate days between
        ddiff = Math.Abs(DateDiff("d", Now, lastdate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))

        ' compare days with demoperiod
        If ddiff > B36ToDez(demo) * 7 Then
            ' expired !
            Return True
        Else
            Return False
        End If
L0:
        Beep()
        Return True
    End Function

    Friend Function GetSettingLicenceDate(ByRef vDate As Date) As Boolean
        Dim strDate As String
        Dim vy As String
        Dim vm As String
        Dim vd As String
        On Error GoTo L0

        ' get date from registry
        strDate = General.fld2str(GetSetting("HIReg", Licencestring, "REGDATE", ""))
        ' A purely numeric value is read as plain text; anything else goes through
        ' codedecode.Decrypt first.
        If strDate <> "" AndAlso Not IsNumeric(strDate) Then
            strDate = codedecode.Decrypt(strDate)
        End If
        If strDate = "" Then
            ' No LastDate -> 1. Run
            GetSettingLicenceDate = False
            vDate = Nothing
        Else
            ' Stored as four-digit day, month and year, e.g. day 7 is "0007", matching
            ' SaveSettingLicenceDate.
            vd = Mid(strDate, 1, 4)
            vm = Mid(strDate, 5, 4)
            vy = Mid(strDate, 9, 4)
            vDate = DateSerial(CInt(Val(vy)), CInt(Val(vm)), CInt(Val(vd)))
            Return True
        End If
        Exit Function
L0:
        vDate = Nothing
        Return False
    End Function

    Private Sub SaveSettingLicenceDate(ByVal vLDate As Date)
        Dim vStr As String
        Dim vd As String = Format(Microsoft.VisualBasic.Day(vLDate), "0000")
        Dim vm As String = Format(Microsoft.VisualBasic.Month(vLDate), "0000")
        Dim vY As String = Format(Microsoft.VisualBasic.Year(vLDate), "0000")

        ' Twelve digits in day-month-year order, encrypted before saving under the licence
        ' string's section.
        vStr = vd & vm & vY
        ' save date to registry
        SaveSetting("HIReg", Licencestring, "REGDATE", codedecode.Encrypt(vStr))
    End Sub

    Friend Function isDemo() As Boolean
        If demo <> "0" Then
            isDemo = True
        Else
            isDemo = False
        End If
    End Function

    Friend Function PropertiesAsBool(ByVal BitPos As Integer) As Boolean
        Dim pp As Long
        Dim vertrag As Long

        On Error GoTo L0

        ' Highest bit index the properties can hold: for PROPERTYLEN 3, log2(36^3 - 1) ≈ 15.51,
        ' rounded into a Long as 16.
        pp = Math.Log(36 ^ PROPERTYLEN - 1) / Math.Log(2)
        If BitPos - 1 > pp Or BitPos < 0 Then
            Err.Raise(6003, "PropertiesAsBoolArray", "BitPos out of range. must be between [0 .. " & pp + 1 & "]")
        End If
        vertrag = PropertiesAsLong()

        ' BitPos is 1-based: properties "00B" equal 11, binary 1011, so positions 1, 2 and 4 are
        ' True and 3 is False.
        If (2 ^ (BitPos - 1) And vertrag) = 2 ^ (BitPos - 1) Then
            Return True
        Else
            Return False
        End If
L0:
        ' Shows the error and returns the default False.
        MsgBox(Err.Source & ": " & Err.Description)
    End Function

    Friend Function PropertiesAsLong() As Long
        PropertiesAsLong = B36ToDez(properties)
    End Function

    ''' <summary>
    ''' Inverts the generator's scrambling: the seed is the sum of character codes, which a
    ''' permutation does not change, so the same 3·Len random positions are rebuilt and their swaps
    ''' with the first character are undone in reverse order.
    ''' </summary>
    Private Function DeScramble(ByVal s As String) As String
        Dim i As Integer, j As Integer, k As Integer
        Dim Wert As Double
        Dim scrext As String
        'Wieviel Zufallszahlen  müssen gebildet werden
        j = 3 * Len(s)
        ReDim arrRND(j), arrSCRBYTE(Len(s))


        For i = 1 To Len(s)
            arrSCRBYTE(i) = Asc(Mid(s, i, 1))
            Wert = Wert + arrSCRBYTE(i)
        Next i

        ' Rnd(-1) before Randomize makes the sequence repeatable for the same seed.
        Rnd(-1)
        Randomize(Wert)

        For i = 1 To j
            'Der String wird 3 mal verschlüsselt
            arrRND(i) = Fix(Microsoft.VisualBasic.Rnd() * Len(s) + 1)
        Next i

        For i = j To 1 Step -1
            k = arrSCRBYTE(1)
            arrSCRBYTE(1) = arrSCRBYTE(arrRND(i))
            arrSCRBYTE(arrRND(i)) = k
        Next i

        scrext = ""
        For i = 1 To Len(s)
            scrext = scrext & Chr(arrSCRBYTE(i))
        Next i
        DeScramble = scrext
    End Function


    ''' <summary>
    ''' Fills the fields like CheckLicence but skips the product and checksum tests; an empty
    ''' argument decodes the previously stored licence string again.
    ''' </summary>
    Friend Sub extract_lizinfo(ByVal vlic As String)
        Dim slic As String
        PROPERTYLEN = vlic.Length - 15

        If vlic <> "" Then
            Licencestring = UCase(vlic)
        End If

        slic = Decode(Licencestring)
        ProductID = slic
        CheckNo = slic
        LicNo = slic
        demo = slic
        NoOfLicences = slic
        computername = slic
        customer = slic
        properties = slic
    End Sub

End Class
