' Writes and reads values in a simple tag-delimited text format. It does this with string
' concatenation and case-insensitive substring search rather than an XML parser. Each Enclose
' method turns a typed value into text between a start and end tag, and the matching Extract
' method finds the first such pair through ExtractFromTags and converts the text back. Both sides
' must therefore agree on format: booleans as -1/0, colours as ARGB integers, strings through the
' local HtmlEncode/HtmlDecode escaping, and binary as Base64. Overloads that take a bare tag name
' build '<name>' and '</name>' and forward to the three-argument form. Many extraction failures
' are caught, logged through Globals.cLog and returned as a default value.
Imports System.Text
Imports System.Web
Imports LibLorbeto.Compat

Namespace XMLClasses
''' <summary>
''' Holds no fields; every member works only on its arguments and on the Globals and modDateTime
''' helpers, so any instance behaves the same as another.
''' </summary>
Public Class clsXml
#Region "XMl Header"
    ''' <summary>
    ''' Always declares UTF-8, whatever encoding the caller later uses to save the text; Chr(34) and
    ''' Convert.ToChar(34) both supply the double quote.
    ''' </summary>
    Public ReadOnly Property XMLHeaderUTF As String
        Get
            Return "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Convert.ToChar(34) & "utf-8" & Convert.ToChar(34) & "?>"
        End Get
    End Property
    Public ReadOnly Property XMLHeaderV6 As String
        Get
            Return XMLHeaderUTF
        End Get
    End Property
    ''' <summary>
    ''' Forwards to XMLHeaderV5, so it also reports the process default encoding.
    ''' </summary>
    Public ReadOnly Property XMLHeaderSysEnc As String
        Get
            Return XMLHeaderV5
        End Get
    End Property
    Public ReadOnly Property XMLHeaderV5 As String
        Get
            ' BodyName of Encoding.Default names the default encoding of the running process, so
            ' the declaration varies with machine and runtime; the text must be saved in that same
            ' encoding for the declaration to hold.
            Dim strCode As String = System.Text.Encoding.Default.BodyName
            Return "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & strCode & Chr(34) & "?>"
        End Get
    End Property
#End Region

#Region "Extraction Methods and Support Methods"
    ''' <summary>
    ''' This function will pull the data out between the OpenTag and CloseTag that is passed to it
    ''' </summary>
    ''' <param name="strData">XML data to extract from</param>
    ''' <param name="TagText">Base TagText than will be enclosed using "<" and "</>"</param>
    ''' <returns>Extracted string from the tags or "" if not found</returns>
    ''' <remarks></remarks>
    Public Function Extract(ByVal strData As String, ByVal TagText As String) As String
        ' Returns the text between the first '<TagText>' and the next '</TagText>', with tags
        ' matched case-insensitively.
        Return ExtractFromTags(strData, CreateOpenTag(TagText), CreateCloseTag(TagText), False)
    End Function
    ''' <summary>
    ''' This function will pull the data out between the OpenTag and CloseTag that is passed to it
    ''' </summary>
    ''' <param name="strData"></param>
    ''' <param name="StartTag"></param>
    ''' <param name="EndTag"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Extract(ByVal strData As String, ByVal StartTag As String, ByVal EndTag As String) As String
        Return ExtractFromTags(strData, StartTag, EndTag, False)
    End Function
    ''' <summary>
    ''' This function will pull the data out between the OpenTag and CloseTag that is passed to it
    ''' </summary>
    ''' <param name="strData"></param>
    ''' <param name="StartTag"></param>
    ''' <param name="EndTag"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ExtractBetweenTags(ByVal strData As String, ByVal StartTag As String, ByVal EndTag As String) As String
        Return ExtractFromTags(strData, StartTag, EndTag, False)
    End Function
    Public Function ConvertToCloseTag(ByVal OpenTag As String) As String
        ' Turns every '<' into '</', so '<Item>' becomes '</Item>'; any attributes in the open tag
        ' are carried into the result unchanged.
        Return OpenTag.Replace("<", "</")
    End Function
    ''' <summary>
    ''' This function will pull the data out of strData including the OpenTag and CloseTag that is passed to it
    ''' </summary>
    ''' <param name="strData">XML data to extract from</param>
    ''' <param name="StartTag">StartTag to extract from</param>
    ''' <param name="EndTag">EndTag to extract to</param>
    ''' <returns>The encloded string including the start and end tags</returns>
    ''' <remarks></remarks>
    Public Function ExtractWithTags(ByVal strData As String, ByVal StartTag As String, ByVal EndTag As String) As String
        Return ExtractFromTags(strData, StartTag, EndTag, True)
    End Function
    ''' <summary>
    ''' Instr positions are 1-based while Substring offsets are 0-based, hence the extra minus one.
    ''' Example: for '&lt;a&gt;xy&lt;/a&gt;' with '&lt;a&gt;' and '&lt;/a&gt;', the start tag is
    ''' found at 1 and StartPos becomes 4. The end tag is found at 6, so without tags Substring(3,
    ''' 2) gives 'xy'. With tags, Substring(0, 6 - 1 + 4) gives all nine characters.
    ''' </summary>
    Public Function ExtractFromTags(ByVal strData As String, ByVal StartTag As String, ByVal EndTag As String, ByVal KeepTags As Boolean) As String
        Dim StartPos As Integer = 0
        Dim EndPos As Integer = 0
        Dim strExtract As String

        Dim StartTagLen As Integer = StartTag.Length()

        ' A missing start tag returns an empty string, so callers cannot tell an absent tag from
        ' an empty value.
        ExtractFromTags = ""

        StartPos = Instr(1, strData, StartTag, CompareMethod.Text) 'It is NOT case sensitive
        If StartPos = 0 Then Exit Function

        StartPos = StartPos + StartTagLen

        ' The end tag is searched only from the first character after the start tag, so a matching
        ' end tag earlier in the data is ignored.
        EndPos = Instr(StartPos, strData, EndTag, CompareMethod.Text)
        If EndPos = 0 Then
            ' With no end tag, everything from the start tag to the end of the data is returned;
            ' when tags are not kept, the Replace below then removes the start tag text.
            strExtract = strData.Substring(StartPos - StartTagLen - 1)
        Else
            If KeepTags Then
                strExtract = strData.Substring(StartPos - StartTagLen - 1, EndPos - (StartPos - StartTagLen) + EndTag.Length)
            Else
                strExtract = strData.Substring(StartPos - 1, EndPos - StartPos)
            End If
        End If
        If False = KeepTags Then 'If they want the tags strip them out
            ' String.Replace is ordinal, unlike the case-insensitive search above, so only copies
            ' spelled exactly like StartTag or EndTag are removed; this also deletes further
            ' copies of the tags inside the extracted text, such as nested elements of the same
            ' name.
            strExtract = strExtract.Replace(StartTag, "")
            strExtract = strExtract.Replace(EndTag, "")
        End If

        ExtractFromTags = strExtract
        If ExtractFromTags Is Nothing Then Return ""

    End Function
    ''' <summary>
    ''' Will removes all instances of a character from a string
    ''' </summary>
    ''' <param name="StringtoStrip">The string to strip characters from</param>
    ''' <param name="Character">The character to Strip out of the string</param>
    ''' <remarks></remarks>
    Public Sub RemoveChar(ByRef StringtoStrip As String, ByVal Character As String)
        ' CompareMethod.Text removes the character in either letter case, and a count of -1
        ' replaces every occurrence. Because the parameter is ByRef, the caller's variable is
        ' overwritten; an empty Character leaves it untouched.
        If Character <> "" Then StringtoStrip = Replace(StringtoStrip, Character, "", 1, -1, CompareMethod.Text)
    End Sub
#End Region

    Public Function EncloseString(ByVal sText As String, ByVal TagText As String) As String
        Return EncloseString(sText, CreateOpenTag(TagText), CreateCloseTag(TagText))
    End Function
    Public Function EncloseString(ByVal sText As String, ByVal StartTag As String, ByVal EndTag As String) As String
        ' The text goes through HtmlEncode, so ExtractString, which applies HtmlDecode, is the
        ' matching reader; Extract would return the escaped form.
        Return (StartTag & HtmlEncode(sText) & EndTag)
    End Function
    Public Function EncloseRTF(ByVal strRTF As String, ByVal StartTag As String, ByVal EndTag As String) As String
        ' No escaping is applied, so the RTF must not contain the end tag text, or ExtractFromTags
        ' will stop there when reading it back.
        Return (StartTag & strRTF & EndTag)
    End Function
#Region "Date \ Time"
    Public Function EncloseDate(ByVal dDate As Date, ByVal TagText As String) As String
        Return (EncloseDate(dDate, CreateOpenTag(TagText), CreateCloseTag(TagText)))
    End Function
    Public Function EncloseDate(ByVal dDate As Date, ByVal StartTag As String, ByVal EndTag As String) As String
        ' Reading back relies on Date.TryParse in ExtractDate understanding the text that
        ' modDateTime.DateToString produces.
        Dim DateString As String = modDateTime.DateToString(dDate)
        Return (StartTag & DateString & EndTag)
    End Function
    Public Function EncloseDateWithoutTime(ByVal dDate As Date, ByVal StartTag As String, ByVal EndTag As String) As String
        Dim DateString As String = modDateTime.DateToStringNoTime(dDate)
        Return StartTag & DateString & EndTag
    End Function
    Public Function EncloseTime(ByVal dDate As Date, ByVal TagText As String) As String
        Return (EncloseTime(dDate, CreateOpenTag(TagText), CreateCloseTag(TagText)))
    End Function
    Public Function EncloseTime(ByVal dDate As Date, ByVal StartTag As String, ByVal EndTag As String) As String
        Dim enclosedTime As String
        ' ExtractTime keeps only the time-of-day part of whatever it parses back.
        enclosedTime = modDateTime.TimeToString(dDate)
        Return StartTag & enclosedTime & EndTag
    End Function
    Public Function EncloseDateWithSeconds(ByVal dDate As Date, ByVal StartTag As String, ByVal EndTag As String) As String
        Dim DateString As String = modDateTime.DateToStringWithTime(dDate)
        Return StartTag & DateString & EndTag
    End Function

#End Region
#Region "Bool / Color"
    Public Function EncloseBool(ByVal bBool As Boolean, ByVal TagText As String) As String
        Return EncloseBool(bBool, CreateOpenTag(TagText), CreateCloseTag(TagText))
    End Function
    Public Function EncloseBool(ByVal bBool As Boolean, ByVal StartTag As String, ByVal EndTag As String) As String
        ' -1 and 0 follow the VB values of True and False and are what CBool in ExtractBool
        ' converts back.
        If bBool Then Return StartTag & "-1" & EndTag
        Return (StartTag & "0" & EndTag)
    End Function

    Public Function EncloseColour(ByVal Colour As System.Drawing.Color, ByVal StartTag As String, ByVal EndTag As String) As String
        ' ToArgb packs alpha, red, green and blue into one signed integer, which ExtractColour
        ' restores with Color.FromArgb; a named colour comes back as an unnamed colour with the
        ' same components.
        Return StartTag & Colour.ToArgb & EndTag
    End Function

    Public Function EncloseColour(ByVal Colour As System.Drawing.Color, ByVal Tag As String) As String
        Return EncloseColour(Colour, CreateOpenTag(Tag), CreateCloseTag(Tag))
    End Function

    Public Function EncloseCData(ByVal StringToEncode As String, ByVal TagText As String) As String
        Return EncloseCData(StringToEncode, CreateOpenTag(TagText), CreateCloseTag(TagText))
    End Function

    ''' <summary>
    ''' Neutralises CDATA markers already in the text so the payload cannot close the section early:
    ''' '&lt;![CDATA[' becomes '&lt;!(CDATA(' and ']]&gt;' becomes '))&gt;'. ExtractCData does not
    ''' reverse these replacements, so such text reads back altered.
    ''' </summary>
    Public Function EncloseCData(ByVal StringToEncode As String, ByVal StartTag As String, ByVal EndTag As String) As String
        Try
            ' Nothing becomes an empty CDATA section rather than an error.
            If StringToEncode Is Nothing Then StringToEncode = ""
            If StringToEncode.Contains("<![CDATA[") Then StringToEncode = StringToEncode.Replace("<![CDATA[", "<!(CDATA(") 'Replace open tag if exists
            If StringToEncode.Contains("]]>") Then StringToEncode = StringToEncode.Replace("]]>", "))>") 'Replace close tag if exists
            Return (StartTag & "<![CDATA[" & StringToEncode & "]]>" & EndTag)
        Catch ex As Exception
            ' After logging, the raw text is returned without tags or CDATA wrapping.
            Dim ReturnString = StringToEncode
            Globals.cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
            Return ReturnString
        End Try

    End Function

    Public Function CreateOpenTag(ByVal TagText As String) As String
        Return ("<" & TagText & ">")
    End Function

    Public Function CreateCloseTag(ByVal TagText As String) As String
        Return ("</" & TagText & ">")
    End Function
#End Region
#Region "Number Functions"
    Public Function EncloseInt(ByVal nNumber As Integer, ByVal TagText As String) As String
        Return EncloseInt(nNumber, CreateOpenTag(TagText), CreateCloseTag(TagText))
    End Function
    Public Function EncloseInt(ByVal nNumber As Integer, ByVal StartTag As String, ByVal EndTag As String) As String
        Return StartTag & nNumber.ToString & EndTag
    End Function

    Public Function EncloseLong(ByVal nNumber As Long, ByVal TagText As String) As String
        Return EncloseLong(nNumber, CreateOpenTag(TagText), CreateCloseTag(TagText))
    End Function
    Public Function EncloseLong(ByVal nNumber As Long, ByVal StartTag As String, ByVal EndTag As String) As String
        Return StartTag & nNumber.ToString & EndTag
    End Function
    Public Function EncloseFloat(ByVal nNumber As Double, ByVal TagText As String) As String
        Return EncloseFloat(nNumber, CreateOpenTag(TagText), CreateCloseTag(TagText))
    End Function
    ''' <summary>
    ''' Double.ToString follows the current culture, so a comma-decimal culture writes 1.5 as '1,5'.
    ''' When modDateTime.CommaThousandSeparator is set, every comma in the assembled string, tags
    ''' included, becomes a dot, giving '1.5'. ExtractFloat reverses the swap under the same flag.
    ''' </summary>
    Public Function EncloseFloat(ByVal nNumber As Double, ByVal StartTag As String, ByVal EndTag As String) As String
        Dim float As String = StartTag & nNumber.ToString & EndTag
        Dim replacedChar As String
        If modDateTime.CommaThousandSeparator Then
            replacedChar = float.Replace(",", ".")
        Else
            replacedChar = float
        End If
        Return replacedChar
    End Function
#End Region

    Public Function Enclose(ByVal strData As String, ByVal TagText As String) As String
        Return Enclose(strData, CreateOpenTag(TagText), CreateCloseTag(TagText))
    End Function

    Public Function Enclose(ByVal strData As String, ByVal StartTag As String, ByVal EndTag As String) As String
        Return (StartTag & strData & EndTag)
    End Function

    Public Function EncloseBase64(ByVal strData As String, ByVal StartTag As String, ByVal EndTag As String, ByVal Unicode As Boolean) As String
        ' EncodeMime64String returns an empty string for empty data, and the unencoded text if
        ' encoding fails.
        Return (StartTag & EncodeMime64String(strData, Unicode) & EndTag)
    End Function

    Public Function EncloseBase64(ByVal strData As String, ByVal TagText As String, ByVal Dummy As String) As String
        ' Dummy is never read; this overload always encodes as UTF-8 and differs from the Boolean
        ' overload only in the type of its third parameter.
        Dim Unicode As Boolean = True
        Return (CreateOpenTag(TagText) & EncodeMime64String(strData, Unicode) & CreateCloseTag(TagText))
    End Function

    Public Function EncloseBase64(ByVal strData As String, ByVal TagText As String, ByVal Unicode As Boolean) As String
        Return (CreateOpenTag(TagText) & EncodeMime64String(strData, Unicode) & CreateCloseTag(TagText))
    End Function
#Region "Number Functions"
    Public Function ExtractInt(ByVal strData As String, ByVal TagText As String) As Integer
        Return ExtractInt(strData, CreateOpenTag(TagText), CreateCloseTag(TagText))
    End Function

    ''' <summary>
    ''' ExtractFromTags returns an empty string rather than Nothing. Both empty text and text CInt
    ''' cannot convert yield 0, so a stored 0 looks the same as a missing or bad value.
    ''' </summary>
    Public Function ExtractInt(ByVal strData As String, ByVal StartTag As String, ByVal EndTag As String) As Integer
        Dim strNumber As String
        strNumber = ExtractFromTags(strData, StartTag, EndTag, False)
        Try
            If strNumber.Length() = 0 Then Return 0
            ' CInt accepts decimal text and rounds to the nearest integer, with halves going to
            ' the even neighbour, so '2.5' gives 2.
            Return CInt(strNumber)
        Catch ex As Exception
            Return 0
        End Try

    End Function

    Public Function ExtractLong(ByVal strData As String, ByVal TagText As String) As Long
        Return ExtractLong(strData, CreateOpenTag(TagText), CreateCloseTag(TagText))
    End Function

    Public Function ExtractLong(ByVal strData As String, ByVal StartTag As String, ByVal EndTag As String) As Long
        Dim strNumber As String
        strNumber = ExtractFromTags(strData, StartTag, EndTag, False)
        ' There is no catch here, so text CLng cannot convert, or a value outside the Long range,
        ' raises an exception to the caller, unlike ExtractInt.
        If strNumber.Length() = 0 Then Return 0
        Return CLng(strNumber)
    End Function

    Public Function ExtractColour(ByVal strData As String, ByVal StartTag As String, ByVal EndTag As String) As System.Drawing.Color
        Dim strNumber As String
        Try
            strNumber = ExtractFromTags(strData, StartTag, EndTag, False)
            ' IsNumeric screens out text that CInt cannot convert; missing or non-numeric values
            ' give Black.
            If IsNumeric(strNumber) Then
                Return System.Drawing.Color.FromArgb(CInt(strNumber))
            Else
                Return System.Drawing.Color.Black
            End If
        Catch ex As Exception
            Return System.Drawing.Color.Black
        End Try
    End Function

    Public Function ExtractColour(ByVal strData As String, ByVal Tag As String) As System.Drawing.Color
        Return ExtractColour(strData, CreateOpenTag(Tag), CreateCloseTag(Tag))
    End Function

    Public Function ExtractCData(ByVal strData As String, ByVal TagText As String) As String
        Return ExtractCData(strData, CreateOpenTag(TagText), CreateCloseTag(TagText))
    End Function

    Public Function ExtractCData(ByVal strData As String, ByVal StartTag As String, ByVal EndTag As String) As String
        Try
            ' The CDATA markers are folded into the tags, so this matches only when '<![CDATA['
            ' directly follows StartTag and ']]>' directly precedes EndTag;
            ' '<n><![CDATA[a<b]]></n>' yields 'a<b'.
            ExtractCData = ExtractFromTags(strData, StartTag & "<![CDATA[", "]]>" & EndTag, False)
            ' Falls back to plain extraction only when the CDATA form is absent, so values written
            ' without CDATA still read back, while an empty CDATA section stays empty. These
            ' Contains checks are case-sensitive, unlike the search in ExtractFromTags.
            If ExtractCData.Length = 0 Then
                If Not strData.Contains(StartTag & "<![CDATA[") Then
                    If strData.Contains(StartTag) Then
                        ExtractCData = ExtractFromTags(strData, StartTag, EndTag, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ExtractCData = ""
            Globals.cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try
    End Function

    Public Function ExtractFloat(ByVal strData As String, ByVal TagText As String) As Double
        Return ExtractFloat(strData, CreateOpenTag(TagText), CreateCloseTag(TagText))
    End Function

    Public Function ExtractFloat(ByVal strData As String, ByVal StartTag As String, ByVal EndTag As String) As Double
        Dim strFloat As String
        Try
            strFloat = ExtractFromTags(strData, StartTag, EndTag, False)
            ' Blank text returns 0.0 without logging. Under the flag, the stored '1.5' becomes
            ' '1,5' before CDbl parses it in the current culture. Unparsable text is logged and
            ' gives 0.0.
            If strFloat.Trim = "" Then
                Return 0.0
            ElseIf CommaThousandSeparator() Then
                Return CDbl(strFloat.Replace(".", ","))
            Else
                Return CDbl(strFloat)
            End If
        Catch ex As Exception
            Globals.cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
            Return 0.0
        End Try
    End Function
#End Region
#Region "Bool / TimeSpan"
    Public Function ExtractBool(ByVal strData As String, ByVal TagText As String) As Boolean
        Return ExtractBool(strData, CreateOpenTag(TagText), CreateCloseTag(TagText))
    End Function

    Public Function ExtractBool(ByVal strData As String, ByVal StartTag As String, ByVal EndTag As String) As Boolean
        Dim DataToExtract As String
        Dim BoolData As Boolean = False

        Try
            ' CBool accepts '-1' and '0' as written by EncloseBool, any other number (non-zero is
            ' True) and 'True' or 'False'. Other text throws, is logged and leaves False; a
            ' missing tag also gives False.
            DataToExtract = ExtractBetweenTags(strData, StartTag, EndTag)
            If DataToExtract.Length > 0 Then
                BoolData = CBool(DataToExtract)
            End If
        Catch ex As Exception
            Globals.cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try

        Return BoolData

    End Function

    Public Function ExtractBoolean(ByVal strData As String, ByVal TagText As String) As Boolean
        Return ExtractBool(strData, CreateOpenTag(TagText), CreateCloseTag(TagText))
    End Function

    Public Function ExtractBoolean(ByVal strData As String, ByVal StartTag As String, ByVal EndTag As String) As Boolean
        Return ExtractBool(strData, StartTag, EndTag)
    End Function

    Public Function ExtractTimeSpan(ByVal strData As String, ByVal TagText As String) As TimeSpan
        Return ExtractTimeSpan(strData, CreateOpenTag(TagText), CreateCloseTag(TagText))
    End Function

    Public Function ExtractTimeSpan(ByVal strData As String, ByVal StartTag As String, ByVal EndTag As String) As TimeSpan
        Dim TimeData As Long
        Dim timeSpanData As TimeSpan
        Try
            ' The text is read as a tick count of 100-nanosecond units, so writers must store
            ' TimeSpan.Ticks; '600000000' is one minute. Missing or non-numeric text makes CLng
            ' throw, which is logged and leaves the zero TimeSpan.
            TimeData = CLng(ExtractBetweenTags(strData, StartTag, EndTag))
            timeSpanData = New TimeSpan(TimeData)
        Catch ex As Exception
            Globals.cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try
        Return timeSpanData
    End Function

#End Region
#Region "Date/Time"
    ''' <summary>
    ''' Extract date
    ''' </summary>
    ''' <param name="strData">XML data to extract from</param>
    ''' <param name="TagText">Base TagText than will be enclosed using "<" and "</>"</param>
    ''' <returns>Default Date(0) if invalid data / no data found. Date Extracted if found</returns>
    ''' <remarks></remarks>
    Public Function ExtractDate(ByVal strData As String, ByVal TagText As String) As Date
        Return ExtractDate(strData, CreateOpenTag(TagText), CreateCloseTag(TagText))
    End Function

    Public Function ExtractDate(ByVal strData As String, ByVal StartTag As String, ByVal EndTag As String) As Date
        ' Date(0) is zero ticks, DateTime.MinValue, and serves as the no-date result for both a
        ' missing tag and unparsable text.
        Dim defaultDate As New Date(0) 'Called Default date 
        Dim DateData As Date

        Try
            ' Date.TryParse follows the current culture, so day and month order must match the
            ' culture that wrote the value; a failed parse falls through to the default without
            ' logging.
            If Date.TryParse(ExtractBetweenTags(strData, StartTag, EndTag), DateData) Then
                Return DateData
            End If 'Shouldn't need an Else as the data must have failed to extract anything 
        Catch ex As Exception
            Globals.cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
            Return defaultDate
        End Try

        Return defaultDate
    End Function

    Public Function ExtractTime(ByVal strData As String, ByVal TagText As String) As Date
        Return ExtractTime(strData, CreateOpenTag(TagText), CreateCloseTag(TagText))
    End Function

    Public Function ExtractTime(ByVal strData As String, ByVal StartTag As String, ByVal EndTag As String) As Date
        Dim TimeData As Date

        Try
            ' Only TimeOfDay survives, so a parsed '14:30' becomes the zero-ticks day plus 14
            ' hours 30 minutes, letting results be compared or subtracted as pure times. When
            ' parsing fails, the function ends without a Return and yields the default Date, which
            ' is also zero ticks.
            If Date.TryParse(ExtractBetweenTags(strData, StartTag, EndTag), TimeData) Then
                Return New Date(TimeData.TimeOfDay.Ticks)
            End If
        Catch ex As Exception
            Return New Date(0) 'Return empty date  
        End Try

    End Function
#End Region

    Public Function ExtractString(ByVal strData As String, ByVal TagText As String) As String
        Return ExtractString(strData, CreateOpenTag(TagText), CreateCloseTag(TagText))
    End Function

    Public Function ExtractString(ByVal strData As String, ByVal StartTag As String, ByVal EndTag As String) As String
        Try
            ' HtmlDecode reverses the escaping applied by EncloseString; an exception while
            ' decoding is logged and yields an empty string.
            ExtractString = HtmlDecode(ExtractBetweenTags(strData, StartTag, EndTag))
        Catch ex As Exception
            Globals.cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
            ExtractString = ""
        End Try
    End Function

    ''' <summary>
    ''' Reverses HtmlEncode rather than HTML entities: '%' plus two hex digits, and '&amp;#' plus
    ''' hex digits and ';', become the character with that code, and everything else is copied. For
    ''' example, 'a%20b%26c&amp;#20ac;' decodes to 'a b&amp;c€'. '&amp;amp;' is copied unchanged,
    ''' and '&amp;#65;' is read as hex 0x65, giving 'e'.
    ''' </summary>
    Public Function HtmlDecode(ByVal StringToDecode As String) As String
        Dim StringToReturn As New StringBuilder()
        Dim chrCharacter As String = "" 'We already converted the value to text so there is no need to use char instead of string
        Dim strCharacters As String = ""
        Dim strNumber As String = ""
        Dim lngLen As Integer
        Dim i As Integer
        Dim lngNumber As String = ""

        ' Nothing compares equal to an empty string in VB, so null input also returns an empty
        ' string.
        If StringToDecode = "" Then
            HtmlDecode = ""
        Else
            lngLen = StringToDecode.Length()
            i = 0
            While i < lngLen
                chrCharacter = StringToDecode(i)
                ' The listed characters are copied just as in the Case Else branch; only '%' and
                ' '&' change the output.
                Select Case chrCharacter
                    Case "a" To "z", _
                        "A" To "Z", _
                        "0" To "9", _
                        ":", _
                        ".", _
                        ",", _
                        "?"
                        StringToReturn.Append(chrCharacter)
                        i = i + 1
                    Case "%"
                        ' Requires two characters after '%', so a '%' in either of the last two
                        ' positions is copied literally. The pair is parsed as hex by CInt with no
                        ' catch here, so '%zz' throws to the caller.
                        If StringToDecode.Length > i + 2 Then
                            strNumber = StringToDecode(i + 1) & StringToDecode(i + 2)
                            strCharacters = System.Convert.ToChar(CInt("&H" & strNumber))
                            StringToReturn.Append(strCharacters)
                            i = i + 3
                        Else
                            StringToReturn.Append(chrCharacter)
                            i = i + 1
                        End If
                    Case "&"

                        ' Only '&#' starts a reference; a lone '&', or one at the end, is copied.
                        ' If no ';' follows, or the text before it is not valid hex, the '&' is
                        ' copied and decoding resumes at the next character.
                        If StringToDecode.Length > i + 1 Then
                            If StringToDecode(i + 1) = "#" Then
                                Try
                                    Dim nPOS As Integer
                                    nPOS = StringToDecode.IndexOf(";"c, i + 1)
                                    If nPOS > 0 Then
                                        strNumber = StringToDecode.Substring(i + 2, nPOS - i - 2)
                                        strCharacters = System.Convert.ToChar(CInt("&H" & strNumber))
                                        StringToReturn.Append(strCharacters)
                                        ' Skips "&#", the digits and ";". For example, "&#20ac;"
                                        ' advances 4 + 3 = 7 characters and appends the character
                                        ' with code 0x20AC.
                                        i = i + Len(strNumber) + 3
                                    Else
                                        StringToReturn.Append(chrCharacter)
                                        i = i + 1
                                    End If
                                Catch ex As Exception
                                    StringToReturn.Append(chrCharacter)
                                    i = i + 1
                                End Try

                            Else
                                StringToReturn.Append(chrCharacter)
                                i = i + 1
                            End If
                        Else
                            StringToReturn.Append(chrCharacter)
                            i = i + 1
                        End If
                    Case Else
                        StringToReturn.Append(chrCharacter)
                        i = i + 1
                End Select
            End While
            HtmlDecode = StringToReturn.ToString
        End If
    End Function

    ''' <summary>
    ''' Only ASCII letters, digits and ':' '.' ',' '?' pass through. Every other character,
    ''' including '%' and '&amp;', is escaped, so HtmlDecode can decode the result without
    ''' ambiguity. Codes below 16 get '%0' plus one hex digit (tab gives '%09'). Codes below 256 get
    ''' '%' plus two digits (space gives '%20', '&lt;' gives '%3c'). Higher codes get '&amp;#' plus
    ''' lowercase hex plus ';' ('€' gives '&amp;#20ac;').
    ''' </summary>
    Public Function HtmlEncode(ByVal StringToEncode As String) As String
        Dim StringToReturn As New StringBuilder()
        Dim chrCharacter As Char 'We already converted the value to text so there is no need to use char instead of string - NOT TRUE
        Dim lngCharacter As Integer
        Dim strCharacter As String = ""
        If StringToEncode Is Nothing Then Return "" 'There is no point encoding a null character
        Try
            For i As Integer = 0 To StringToEncode.Length() - 1
                chrCharacter = StringToEncode(i)
                Select Case chrCharacter
                    Case "a"c To "z"c, _
                        "A"c To "Z"c, _
                        "0"c To "9"c, _
                        ":"c, _
                        "."c, _
                        ","c, _
                        "?"c
                        StringToReturn.Append(chrCharacter)
                    Case Else

                        ' Each UTF-16 code unit is escaped on its own, so a character outside the
                        ' basic plane becomes two '&#...;' references, one per surrogate, which
                        ' HtmlDecode appends back in order.
                        lngCharacter = System.Convert.ToInt32(chrCharacter)
                        If lngCharacter < 16 Then
                            strCharacter = "%0" & Convert.ToString(lngCharacter, 16)
                        ElseIf lngCharacter < 256 Then
                            strCharacter = "%" & Convert.ToString(lngCharacter, 16)
                        Else
                            strCharacter = "&#" & Convert.ToString(lngCharacter, 16) & ";"
                        End If
                        StringToReturn.Append(strCharacter)
                End Select
            Next
        Catch ex As Exception

        End Try

        Return StringToReturn.ToString
    End Function

    Public Function ExtractBase64(ByVal strData As String, ByVal StartTag As String, ByVal EndTag As String) As Byte()
        Try
            ' A missing tag yields an empty string, which decodes to an empty array; invalid
            ' Base64 is logged inside DecodeMime64String and returns a single zero byte.
            Return DecodeMime64String(ExtractBetweenTags(strData, StartTag, EndTag))
        Catch ex As Exception
            ' The fallback is a one-element array holding 0, not an empty array, and this overload
            ' does not log.
            Return New Byte(0) {}
        End Try
    End Function

    Public Function ExtractBase64(ByVal strData As String, ByVal TagText As String) As Byte()
        Dim StartTag As String = CreateOpenTag(TagText)
        Dim EndTag As String = CreateCloseTag(TagText)
        Try
            Return DecodeMime64String(ExtractBetweenTags(strData, StartTag, EndTag))
        Catch ex As Exception
            Dim ReturnData() As Byte = New Byte(0) {}
            Globals.cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
            Return ReturnData
        End Try
    End Function

    Public Function ExtractXMLArray(ByVal XMLData As String, ByVal XMLOpenTag As String, ByVal XMLCloseTag As String, ByVal ElementCloseTag As String, ByRef DataArray() As String) As Boolean
        ExtractXMLArray = False
        Try
            ' The container is kept with its tags, so the first piece from MySplit begins with
            ' XMLOpenTag and the last piece is the container's close tag; '<list><i>a</i></list>'
            ' split on '</i>' gives '<list><i>a</i>' and '</list>'.
            XMLData = ExtractWithTags(XMLData, XMLOpenTag, XMLCloseTag)
            If XMLData = "" Then
                ' Writing element 0 assumes the caller passed an allocated array; with Nothing,
                ' the exception is logged. In both cases a missing container returns False.
                DataArray(0) = ""
            Else
                Return ExtractXMLArray(XMLData, ElementCloseTag, DataArray)
            End If
        Catch ex As Exception
            Globals.cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try
    End Function

    Public Function ExtractXMLArray(ByVal XMLData As String, ByVal ElementCloseTag As String, ByRef DataArray() As String) As Boolean
        ExtractXMLArray = False
        Try
            ' True only when MySplit completes; any failure leaves False.
            ExtractXMLArray = MySplit(XMLData, ElementCloseTag, DataArray)
        Catch ex As Exception
            Globals.cLog.AddAction(ex.ToString, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try
    End Function
    'Strips all data between and including the XML open and Close tag passed into the function
    'Basic text style function
    Public Function StripBetweenTagsF(ByVal StringToAlter As String, ByVal TagText As String) As String
        ' Builds the tags through the shared Globals.cXML instance instead of this one, which
        ' gives the same tags because CreateOpenTag and CreateCloseTag use no instance state.
        Return Globals.cText.StripBetweenTagsF(StringToAlter, Globals.cXML.CreateOpenTag(TagText), Globals.cXML.CreateCloseTag(TagText))
    End Function
    Public Function StripBetweenTagsF(ByVal StringToAlter As String, ByVal StartTag As String, ByVal EndTag As String) As String
        Return Globals.cText.StripBetweenTagsF(StringToAlter, StartTag, EndTag)
    End Function

    'Splits a string in a given resolution into segments and returns a one dimensional array containing each segment
    Private Function MySplit(ByVal strData As String, ByVal Sep As String, ByRef DataArray() As String) As Boolean
        Dim inSet As New Collections.ObjectModel.Collection(Of Integer)
        Dim closeTag As Integer = 0
        Dim nextTag As Integer = 0
        Dim lastTag As Integer = 0
        Dim cnt, loc, Start, NewLen As Integer

        MySplit = False
        Try
            Dim SepLen As Integer = Sep.Length

            'Create a Collection holding the index of each seperator tag in strData
            Do
                ' Instr is 1-based and case-insensitive, so inSet collects the 1-based position of
                ' each separator, with each search starting one past the previous hit.
                closeTag = Instr(closeTag + 1, strData, Sep, CompareMethod.Text)
                If closeTag > 0 Then inSet.Add(closeTag)
            Loop Until closeTag = 0

            'To save time get the end of the string
            inSet.Add(strData.Length - 1)
            'Get the number of items from the collection
            cnt = inSet.Count()

            If cnt = 0 Then
                ReDim DataArray(0 To 0)
                DataArray(0) = strData
                MySplit = True
                Exit Function
            End If

            'Dimension the Data Array
            ReDim DataArray(0 To cnt - 1)
            Start = cnt - 1
            nextTag = 0
            loc = 0

            ' Example with Sep '</i>': '<i>a</i><i>b</i>' gives positions 5 and 13 plus the end
            ' marker 15, so the array gets three slots. The pieces are Substring(0, 8) '<i>a</i>'
            ' and Substring(8, 8) '<i>b</i>', each keeping its separator. The last slot receives
            ' only text after the final separator and stays Nothing here.
            For Each item As Integer In inSet
                nextTag = item
                ' lastTag is the 0-based start of the current piece and nextTag the 1-based
                ' separator position, so this length reaches the end of the separator.
                NewLen = nextTag - (lastTag + 1) + SepLen
                If loc < Start Then
                    DataArray(loc) = strData.Substring(lastTag, NewLen)

                Else
                    ' The final slot takes any trailing text; when the data ends with a separator,
                    ' it is left Nothing.
                    If lastTag < strData.Length Then
                        DataArray(loc) = strData.Substring(lastTag)
                    End If
                End If
                loc += 1
                ' Moves to the 0-based index just past the separator: its 1-based position plus
                ' its length minus one.
                lastTag = nextTag + SepLen - 1
            Next


            ' Reached only when the loop finishes; an exception skips this, and the function
            ' returns False with whatever slots were filled so far.
            MySplit = True

        Catch ex As Exception
        End Try
    End Function

    Public Function RemoveDoubleSpaces(ByVal StringToClean As String) As String
        Try
            ' Collapses each run of two or more space characters into one, leaving tabs and other
            ' whitespace alone. A Nothing argument makes Regex.Replace throw; the exception is
            ' swallowed and Nothing is returned.
            StringToClean = System.Text.RegularExpressions.Regex.Replace(StringToClean, "[ ][ ]+", " ")
        Catch ex As Exception
        End Try
        Return StringToClean
    End Function
    Public Function DecodeMime64ToArray(ByVal Content As String) As Byte()
        Dim ResultArray() As Byte = New Byte(0) {}

        Try
            ' Invalid Base64, or Nothing input, ends in the catch, which logs and returns the
            ' initial one-element zero array.
            ResultArray = Convert.FromBase64String(New String(Content.ToCharArray))
        Catch ex As Exception
            Globals.cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try

        Return ResultArray

    End Function
    Public Function DecodeMime64String(ByVal Content As String) As Byte()
        Dim DecodedData As Byte()
        Dim Encoder As Text.Encoding

        Try
            Encoder = New Text.ASCIIEncoding
            ' Line breaks are removed before decoding. Everything from the first '?' on is
            ' dropped, since '?' is not a Base64 character; 'QUJD?xyz' decodes as 'QUJD', the
            ' bytes of 'ABC'.
            Content = Content.Replace(vbCr, "")
            Content = Content.Replace(vbLf, "")
            If Content.Contains("?") Then
                Content = Content.Substring(0, Content.IndexOf("?"))
            End If
            DecodedData = DecodeMime64ToArray(Content)

        Catch ex As Exception
            Globals.cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
            DecodedData = New Byte(0) {}
        End Try

        Return DecodedData

    End Function

    Public Function EncodeMime64String(ByVal Content As String, ByVal Unicode As Boolean) As String
        Dim ResultantData As String

        Try
            EncodeMime64String = ""

            ' Empty content returns an empty string before any encoding. A Nothing argument throws
            ' here, is logged, and Nothing is returned from the catch.
            If Content.Length = 0 Then
                Exit Function
            End If

            Dim SourceData() As Byte
            ' With Unicode False, the ASCII encoder replaces each non-ASCII character with '?', so
            ' such text does not survive the round trip; UTF-8 keeps every character.
            If Unicode Then
                SourceData = System.Text.Encoding.UTF8.GetBytes(Content)
            Else
                SourceData = System.Text.Encoding.ASCII.GetBytes(Content)
            End If
            ResultantData = Convert.ToBase64String(SourceData)

        Catch ex As Exception
            Globals.cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
            ResultantData = Content
        End Try

        Return ResultantData

    End Function

    ''' <summary>
    ''' Appends the text between each OpenTag/CloseTag pair to colResults, which is not cleared
    ''' first. Tags match case-insensitively, and the scan stops at the first open tag with no close
    ''' tag after it.
    ''' </summary>
    Public Sub ExtractAllBetween(ByVal ProjContent As String, ByVal OpenTag As String, ByVal CloseTag As String, ByRef colResults As clsCollection(Of String), ByVal UniqueOnly As Boolean)

        Try

            Dim ResponseId, PosStop As Integer
            Dim ResponseText As String = ""
            Dim intOpenTagLen As Integer = OpenTag.Length

            ResponseId = Instr(ProjContent, OpenTag, CompareMethod.Text)
            While (ResponseId > 0)   'While one of the Open tags are found
                ' Turns the 1-based hit into the 0-based index of the first content character, and
                ' the Instr below starts from that same character. In '<a>x</a><a>y</a>', the open
                ' tag is at 1, ResponseId becomes 3, and the close tag is found at 5. PosStop
                ' becomes 4, and Substring(3, 1) gives 'x'.
                ResponseId = ResponseId + intOpenTagLen - 1
                PosStop = Instr(ResponseId + 1, ProjContent, CloseTag, CompareMethod.Text)
                If PosStop = 0 Then
                    Exit While
                Else
                    PosStop = PosStop - 1
                End If

                ResponseText = ProjContent.Substring(ResponseId, PosStop - ResponseId)
                ' UniqueOnly skips text that colResults.Contains reports as present, including
                ' results added before this call.
                If UniqueOnly Then
                    If colResults.Contains(ResponseText) = False Then
                        colResults.Add(ResponseText, "", Nothing, Nothing)
                    End If
                Else
                    colResults.Add(ResponseText, "", Nothing, Nothing)
                End If


                ' The next search starts at 1-based PosStop, the last content character, so it
                ' finds the following open tag; in the example above it lands at 9 and yields 'y'.
                ResponseId = Instr(PosStop, ProjContent, OpenTag, CompareMethod.Text)

            End While


        Catch ex As Exception
            Globals.cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try
    End Sub
End Class
End Namespace
