Imports System.Globalization
Imports System.Text.RegularExpressions
Public Module StringExtension


#Region "Xpath search functions"

    ''' <summary>Extrait d'une chaine un contexte XML/HTML</summary>
    ''' <param name="Source">Chaine Source XML</param>
    ''' <param name="Tag">Balise à rechercher</param>
    ''' <param name="StartPosition">Position de début de recherche</param>
    ''' <param name="OuterContext">Si Vrai : Retourne la balise avec sons contenu
    ''' Si Faux : Retourné le contenu sans les balisse racines</param>
    ''' <param name="RealStartPosition">0: début de la balise 
    ''' >0: position dans source du dernier caractère de la balise de fermeture de la balise source</param>
    Public Function GetFullTagContext(ByVal Source As String, ByVal Tag As String _
                                      , Optional ByVal StartPosition As Integer = 0 _
                                      , Optional ByVal OuterContext As Boolean = True _
                                      , Optional ByRef RealStartPosition As Integer = 0, Optional ByRef RealEndPosition As Integer = 0) As String
        Dim Ret As String, OpenTag As String = "", CloseTag As String = "" _
            , lOpenTag As Integer = 0, lCloseTag As Integer = 0 _
            , StartTagPos As Integer = 0, EndTagPos As Integer = 0 _
            , StartContext As Integer = 0, EndContext As Integer = 0 _
            , TagLevel As Integer = 0
        ' Source is upper-cased before searching, so tag matching ignores case and any text
        ' returned is upper case too.
        Source = Source.ToUpper()
        Tag = Tag.ToUpper
        OpenTag = "<" + Tag
        CloseTag = "</" + Tag + ">"
        lOpenTag = OpenTag.Length
        lCloseTag = CloseTag.Length
        ' Mid is 1-based, so StartPosition counts the characters to skip. The positions set below
        ' are 1-based.
        For i As Integer = StartPosition + 1 To Source.Length
            ' The open tag has no closing bracket, so tags that carry attributes still match; a tag
            ' whose name only starts with Tag does not.
            If Mid(Source, i, lOpenTag) = OpenTag AndAlso Not Mid(Source, i + lOpenTag, 1) Like "[A-Z0-9_:.-]" Then
                If TagLevel = 0 Then StartTagPos = i
                If TagLevel = 1 AndAlso StartContext <= 0 Then StartContext = i
                TagLevel += 1
            End If
            If Mid(Source, i, lCloseTag) = CloseTag Then
                TagLevel -= 1
                If TagLevel = 1 Then EndContext = i + lCloseTag
                If TagLevel <= 0 Then
                    EndTagPos = i + lCloseTag
                    Exit For
                End If
            End If
        Next
        If StartContext = 0 Then StartContext = StartTagPos
        If EndContext = 0 Then EndContext = EndTagPos
        If OuterContext = True Then
            ' The positions are set even when no tag is found; in that case they stay at 0.
            RealStartPosition = StartTagPos : RealEndPosition = EndTagPos
        Else
            RealStartPosition = StartContext : RealEndPosition = EndContext
        End If
        If StartTagPos > 0 AndAlso EndTagPos > 0 Then
            If OuterContext = True Then
                Ret = Mid(Source, StartTagPos, EndTagPos - StartTagPos)
            Else
                Ret = Mid(Source, StartContext, EndContext - StartContext)
            End If
        Else
            Ret = String.Empty
        End If
        Return Ret
    End Function
    Public Function GetSingleRegexResult(ByVal Source As String, ByVal RegexString As String, Optional ByVal GroupIndex As Integer = 0 _
                                         , Optional ByRef Position As Integer = 0) As String
        Dim Ret As String, RegexMatch As Match = Nothing, RegexpObject As New Text.RegularExpressions.Regex(RegexString)
        RegexMatch = RegexpObject.Match(Source)
        ' With no match, the group is empty and Position is 0, the same as a match at the start.
        Position = RegexMatch.Groups(GroupIndex).Index
        Ret = RegexMatch.Groups(GroupIndex).Value
        Return Ret
    End Function
    Public Function GetRegexResult(ByVal Source As String, ByVal RegexString As String, Optional ByVal GroupIndex As Integer = 0 _
                                    , Optional ByRef Positions As Integer() = Nothing) As String()
        Dim RegexMatch As Match = Nothing, RegexpObject As New Text.RegularExpressions.Regex(RegexString), RetArr As String() = Nothing, RetPos As Integer() = Nothing, NextIndex = 0

        RegexMatch = RegexpObject.Match(Source)
        ' With no match, both the result and Positions stay Nothing rather than empty arrays.
        Do While RegexMatch.Success
            ReDim Preserve RetArr(NextIndex), RetPos(NextIndex)
            RetArr(NextIndex) = RegexMatch.Groups(GroupIndex).Value
            RetPos(NextIndex) = RegexMatch.Groups(GroupIndex).Index
            NextIndex += 1
            RegexMatch = RegexMatch.NextMatch()
        Loop
        Positions = RetPos
        Return RetArr
    End Function

#End Region

#Region "HTML"
    ''' <summary>
    ''' Extrait sans aucune balise de l'élément
    ''' </summary>
    ''' <param name="Source">chaine XML</param>
    Public Function GetLastElementsText(ByVal Source As String) As String
        Dim oXmldoc As New Xml.XmlDocument, oXmlListNode As Xml.XmlNodeList, oXmlNode As Xml.XmlNode
        Dim RetString As String = ""
        ' External DTDs and entities are not resolved.
        oXmldoc.XmlResolver = Nothing
        ' The root wrapper lets a fragment with several top-level elements load. Input that is not
        ' well-formed XML makes LoadXml throw.
        Source = "<root>" + Source + "</root>"
        oXmldoc.LoadXml(Source)
        oXmlListNode = oXmldoc.SelectNodes("root")
        For Each oXmlNode In oXmlListNode
            GetLastElementsText2(oXmlNode, RetString)
            If oXmlNode.ChildNodes.Count <= 0 Then
                ' Leaf texts are joined in document order with single spaces, for example
                ' "<a>x</a><b>y</b>" gives "x y".
                RetString &= oXmlNode.InnerText + " "
            End If
        Next
        Return Trim(RetString)
    End Function
    Private Sub GetLastElementsText2(ByVal Node As Xml.XmlNode, ByRef Ret As String)
        If Node.ChildNodes.Count > 0 Then
            For Each oXmlNode As Xml.XmlNode In Node.ChildNodes
                GetLastElementsText2(oXmlNode, Ret)
                If oXmlNode.ChildNodes.Count <= 0 Then
                    Ret &= oXmlNode.InnerText + " "
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Filtre les caractères spéciaux
    ''' </summary>
    ''' <param name="Source"></param>
    ''' <remarks>Supprime les &amp;nbsp;; &amp;quot;</remarks>
    Public Function MaskXML(ByVal Source As String) As String
        ' vbTextCompare also removes upper-case forms such as "&NBSP;". The entities are removed,
        ' not replaced by their characters.
        Source = Replace(Source, "&nbsp;", "", , , vbTextCompare)
        Source = Replace(Source, "&quot;", "", , , vbTextCompare)
        Source = Replace(Source, "&apos;", "", , , vbTextCompare)
        Return Source
    End Function

#End Region

#Region "SQL"
    ''' <summary>
    ''' Retourne une valeur DBNull quand la chaine est vide
    ''' </summary>
    ''' <param name="Source">Chaine à tester</param>
    Public Function ToDBParameterValue(ByVal Source As String, Optional ByVal MaxLength As Integer = 0) As Object
        ' Only Nothing and "" become DBNull; strings of spaces are kept.
        If (Source Is Nothing OrElse String.IsNullOrEmpty(Source)) Then
            Return DBNull.Value
        ElseIf MaxLength <= 0 Then
            Return Source
        Else
            ' A positive MaxLength truncates, for example "ABCDEF" with 3 gives "ABC".
            Return Mid(Source, 1, MaxLength)
        End If
    End Function
#End Region

#Region "e-mail"
    Function IsValidEmail(ByVal source As String) As Boolean
        Try
            Dim ma As New System.Net.Mail.MailAddress(source)
            Return True
        Catch ex As FormatException
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "Phone"
    Private invalid As Boolean = False

    Private Function DomainMapper(ByVal match As Match) As String
        ' Domain name with any characters outside the US-ASCII character set 
        ' will be converted to Punycode format. Otherwise it will skipped for conversion.

        ' IdnMapping class with default property values.
        Dim idn As New IdnMapping()

        Dim domainName As String = match.Groups(2).Value
        Try
            domainName = idn.GetAscii(domainName)
        Catch e2 As ArgumentException
            ' This module-level flag is shared by all callers and is not reset here.
            invalid = True
        End Try

        Return match.Groups(1).Value + domainName
    End Function 'DomainMapper

    ''' <summary>Retourne le numéro sous format FR: 0912345678 
    ''' </summary>
    ''' <param name="source"></param>
    Public Function FormatPhoneNumber(ByVal source As String) As String
        'See https://msdn.microsoft.com/en-us/library/cc892700(v=office.12).aspx
        If (String.IsNullOrEmpty(source)) Then Return String.Empty

        Dim RetS As String = ""
        source = Trim(source)
        ' Trim comes first, so a "+" after leading spaces is still kept. Example: "+33 1 23 45 67
        ' 89" gives "+33123456789".
        If source.StartsWith("+") Then
            RetS = "+"
            source = Mid(source, 2)
        End If
        For Each c As String In source
            If IsNumeric(c) Then RetS &= c
        Next

        Return RetS

    End Function

#End Region


End Module
