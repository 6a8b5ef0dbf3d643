' Calls a SOAP 1.1 web service that creates GA runs, deletes, saves and lists per-input
' statistics, saves high quality rules and answers one enablement query. It builds each envelope
' by hand with LINQ to XML and posts it with WebClient. Every public method hands Invoke its
' operation name and alternating argument names and values. Invoke serializes them through ToXml,
' posts them, turns a SOAP fault into an InvalidOperationException and returns the operation's
' response element. Scalar results are then read from that element's Result child, while
' GAGetInputsEx fills its ByRef lists through ReadArray. The only shared state is the endpoint
' address, read once by the constructor, so calls are independent and need no particular order.
Imports System.Net
Imports System.Xml.Linq

Namespace GaltaTo

    ''' <summary>
    ''' An array as the GA web service sends it; a list the callers index.
    ''' </summary>
    Public Class ArrayOfString
        Inherits List(Of String)
    End Class

    ''' <summary>
    ''' Integer counterpart of ArrayOfString; its parameterless constructor lets ReadArray create it
    ''' through the New constraint.
    ''' </summary>
    Public Class ArrayOfInt
        Inherits List(Of Integer)
    End Class

    ''' <summary>
    ''' Single-precision counterpart; ranks arrive as xsd float text and are parsed by
    ''' XmlConvert.ToSingle, so the decimal point does not depend on the current culture.
    ''' </summary>
    Public Class ArrayOfFloat
        Inherits List(Of Single)
    End Class

    ''' <summary>
    ''' Client of the GA web service (the shared input statistics and high quality rules) over
    ''' SOAP 1.1. The address is the application setting named like the endpoint configuration
    ''' ("GaltaToSoap" in appSettings); without it every call fails.
    ''' </summary>
    Public Class GaltaToSoapClient

        ''' <summary>
        ''' Namespace of every operation, argument and result element, and the prefix of the
        ''' SOAPAction header; the service's element names must match it exactly, or the Element
        ''' lookups below return Nothing.
        ''' </summary>
        Private Const SERVICE_NAMESPACE As String = "http://tempuri.org/"
        ''' <summary>
        ''' Set once by the constructor and never changed, so one client can post any number of
        ''' calls to the same address.
        ''' </summary>
        Private ReadOnly msAddress As String

        Public Sub New(ByVal sEndpointConfigurationName As String)
            ' AppSettings returns Nothing for an absent key, which IsNullOrEmpty treats like an
            ' empty value, so a constructed client always holds a non-empty address.
            msAddress = System.Configuration.ConfigurationManager.AppSettings(sEndpointConfigurationName)
            If String.IsNullOrEmpty(msAddress) Then
                Throw New InvalidOperationException("No address is set for the web service endpoint '" & sEndpointConfigurationName & "'.")
            End If
        End Sub

        Public Function GACreateRunIDEx(ByVal nTableID As Integer, ByVal nCustNum As Integer, ByVal sProfile As String, ByVal sStrategy As String, ByVal bLong As Boolean,
                                        ByVal sTimeFrame As String, ByVal sTarget As String, ByVal sTargetParam As String, ByVal nConstraintHits As Integer,
                                        ByVal fConstraintPPT As Single, ByVal nConstraintHR As Integer, ByVal dTrainingPeriodStart As Date, ByVal dTrainingPeriodEnd As Date,
                                        ByVal nNumSymbols As Integer, ByVal nNumIterations As Integer, ByVal nNumDataSamples As Integer, ByVal nNumRules As Integer) As Integer
            ' The explicit XElement-to-Integer conversion parses the text of the Result child, so
            ' a Result element whose text is 42 yields 42.
            Return CInt(Invoke("GACreateRunIDEx", "nTableID", nTableID, "nCustNum", nCustNum, "sProfile", sProfile, "sStrategy", sStrategy, "bLong", bLong,
                               "sTimeFrame", sTimeFrame, "sTarget", sTarget, "sTargetParam", sTargetParam, "nConstraintHits", nConstraintHits,
                               "fConstraintPPT", fConstraintPPT, "nConstraintHR", nConstraintHR, "dTrainingPeriodStart", dTrainingPeriodStart,
                               "dTrainingPeriodEnd", dTrainingPeriodEnd, "nNumSymbols", nNumSymbols, "nNumIterations", nNumIterations,
                               "nNumDataSamples", nNumDataSamples, "nNumRules", nNumRules).Element(XName.Get("GACreateRunIDExResult", SERVICE_NAMESPACE)))
        End Function

        Public Sub GADeleteInputStatsEx(ByVal nTableID As Integer, ByVal nRunID As Integer, ByVal nCustNum As Integer)
            ' The response body is discarded; the caller learns of failure only through the
            ' exception that Invoke throws on a SOAP fault or that WebClient throws on a transport
            ' error.
            Invoke("GADeleteInputStatsEx", "nTableID", nTableID, "nRunID", nRunID, "nCustNum", nCustNum)
        End Sub

        Public Sub GASaveInputStatsEx(ByVal nTableID As Integer, ByVal nRunID As Integer, ByVal bLong As Boolean, ByVal sInput As String, ByVal nType As Integer,
                                      ByVal sSymbol As String, ByVal bRequired As Boolean, ByVal sCondition As String, ByVal sTimeframe As String,
                                      ByVal nIterations As Integer, ByVal nUsed As Integer, ByVal nRemoved As Integer, ByVal dDeltaPPT As Double, ByVal dStDevPPT As Double,
                                      ByVal dDeltaHR As Double, ByVal dStDevHR As Double, ByVal dDeltaEC As Double, ByVal dStDevEC As Double)
            ' Boolean and Double values go through ToXml, so bRequired is sent as lowercase true
            ' or false and dDeltaPPT keeps a period as decimal point whatever the current culture.
            Invoke("GASaveInputStatsEx", "nTableID", nTableID, "nRunID", nRunID, "bLong", bLong, "sInput", sInput, "nType", nType, "sSymbol", sSymbol,
                   "bRequired", bRequired, "sCondition", sCondition, "sTimeframe", sTimeframe, "nIterations", nIterations, "nUsed", nUsed, "nRemoved", nRemoved,
                   "dDeltaPPT", dDeltaPPT, "dStDevPPT", dStDevPPT, "dDeltaHR", dDeltaHR, "dStDevHR", dStDevHR, "dDeltaEC", dDeltaEC, "dStDevEC", dStDevEC)
        End Sub

        ''' <summary>
        ''' Up to nMaxInputs inputs of one side whose hash sorts after sLastHash, with their ranks
        ''' and run counts; returns how many.
        ''' </summary>
        Public Function GAGetInputsEx(ByVal nTableID As Integer, ByVal nMaxInputs As Integer, ByVal bLong As Boolean, ByVal sLastHash As String,
                                      ByRef oInputHash As ArrayOfString, ByRef oInput As ArrayOfString, ByRef oSymbol As ArrayOfString, ByRef oType As ArrayOfInt,
                                      ByRef oCondition As ArrayOfString, ByRef oRankPPT As ArrayOfFloat, ByRef oNumRunsPPT As ArrayOfInt, ByRef oRankHR As ArrayOfFloat,
                                      ByRef oNumRunsHR As ArrayOfInt, ByRef oRankEC As ArrayOfFloat, ByRef oNumRunsEC As ArrayOfInt) As Integer
            ' Each output list below is rebuilt from the child element of the same name, so any
            ' lists the caller passed in are replaced, never appended to.
            Dim oResponse As XElement = Invoke("GAGetInputsEx", "nTableID", nTableID, "nMaxInputs", nMaxInputs, "bLong", bLong, "sLastHash", sLastHash)
            ' Strings pass through unchanged; an absent element gives an empty list rather than
            ' Nothing.
            oInputHash = ReadArray(Of ArrayOfString, String)(oResponse, "oInputHash", Function(s) s)
            oInput = ReadArray(Of ArrayOfString, String)(oResponse, "oInput", Function(s) s)
            oSymbol = ReadArray(Of ArrayOfString, String)(oResponse, "oSymbol", Function(s) s)
            ' XmlConvert.ToInt32 throws FormatException on non-integer text, which ends the call
            ' while the lists assigned before it keep their new values.
            oType = ReadArray(Of ArrayOfInt, Integer)(oResponse, "oType", Function(s) Xml.XmlConvert.ToInt32(s))
            oCondition = ReadArray(Of ArrayOfString, String)(oResponse, "oCondition", Function(s) s)
            oRankPPT = ReadArray(Of ArrayOfFloat, Single)(oResponse, "oRankPPT", Function(s) Xml.XmlConvert.ToSingle(s))
            oNumRunsPPT = ReadArray(Of ArrayOfInt, Integer)(oResponse, "oNumRunsPPT", Function(s) Xml.XmlConvert.ToInt32(s))
            oRankHR = ReadArray(Of ArrayOfFloat, Single)(oResponse, "oRankHR", Function(s) Xml.XmlConvert.ToSingle(s))
            oNumRunsHR = ReadArray(Of ArrayOfInt, Integer)(oResponse, "oNumRunsHR", Function(s) Xml.XmlConvert.ToInt32(s))
            oRankEC = ReadArray(Of ArrayOfFloat, Single)(oResponse, "oRankEC", Function(s) Xml.XmlConvert.ToSingle(s))
            oNumRunsEC = ReadArray(Of ArrayOfInt, Integer)(oResponse, "oNumRunsEC", Function(s) Xml.XmlConvert.ToInt32(s))
            ' The returned count is read from the Result element on its own, apart from the
            ' lengths of the lists filled above.
            Return CInt(oResponse.Element(XName.Get("GAGetInputsExResult", SERVICE_NAMESPACE)))
        End Function

        Public Function NClubServerEnabled(ByVal nCustNum As Integer, ByVal sDalrizaId As String, ByVal sSiteKey As String) As Boolean
            ' The explicit XElement-to-Boolean conversion reads xsd boolean text, accepting true,
            ' false, 1 or 0.
            Return CBool(Invoke("NClubServerEnabled", "nCustNum", nCustNum, "sDalrizaId", sDalrizaId, "sSiteKey", sSiteKey).Element(XName.Get("NClubServerEnabledResult", SERVICE_NAMESPACE)))
        End Function

        Public Sub GASaveHighQualityRuleEx(ByVal nCustNum As Integer, ByVal sRuleXML As String, ByVal sCommaGenes As String, ByVal bLong As Boolean, ByVal sProfile As String,
                                           ByVal sStrategy As String, ByVal sFitnessType As String, ByVal sTimeFrame As String, ByVal nNumDataSamples As Integer,
                                           ByVal nNumSymbols As Integer, ByVal nNumValidationDataSets As Integer, ByVal dTrainingPeriodStart As Date, ByVal dTrainingPeriodEnd As Date,
                                           ByVal nHits As Integer, ByVal fHitRate As Single, ByVal fProfit As Single, ByVal fAvgBarsInTrade As Single, ByVal fUniqueness As Single,
                                           ByVal fEC As Single, ByVal nNumActiveGenes As Integer)
            ' sRuleXML is added as text content, so LINQ to XML escapes its angle brackets and the
            ' rule travels as a string, not as nested elements.
            Invoke("GASaveHighQualityRuleEx", "nCustNum", nCustNum, "sRuleXML", sRuleXML, "sCommaGenes", sCommaGenes, "bLong", bLong, "sProfile", sProfile,
                   "sStrategy", sStrategy, "sFitnessType", sFitnessType, "sTimeFrame", sTimeFrame, "nNumDataSamples", nNumDataSamples, "nNumSymbols", nNumSymbols,
                   "nNumValidationDataSets", nNumValidationDataSets, "dTrainingPeriodStart", dTrainingPeriodStart, "dTrainingPeriodEnd", dTrainingPeriodEnd,
                   "nHits", nHits, "fHitRate", fHitRate, "fProfit", fProfit, "fAvgBarsInTrade", fAvgBarsInTrade, "fUniqueness", fUniqueness, "fEC", fEC,
                   "nNumActiveGenes", nNumActiveGenes)
        End Sub

        ''' <summary>
        ''' Posts one operation (name/value pairs) and returns the operation's response element.
        ''' </summary>
        Private Function Invoke(ByVal sOperation As String, ByVal ParamArray aoArguments() As Object) As XElement
            ' Arguments come as name, value pairs: even entries are element names and odd entries
            ' their values; the call element and its children all live in the service namespace.
            Dim xs As XNamespace = SERVICE_NAMESPACE
            Dim soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
            Dim oCall As New XElement(xs + sOperation)
            For n As Integer = 0 To aoArguments.Length - 1 Step 2
                ' Each value becomes the text of a child element; Nothing turns into an empty
                ' string in ToXml and so into an empty element.
                oCall.Add(New XElement(xs + CStr(aoArguments(n)), ToXml(aoArguments(n + 1))))
            Next
            Dim oEnvelope As New XElement(soap + "Envelope", New XElement(soap + "Body", oCall))

            Dim sResponse As String
            Using oClient As New WebClient()
                oClient.Headers(HttpRequestHeader.ContentType) = "text/xml; charset=utf-8"
                ' SOAP 1.1 routes on this header, which is the namespace followed by the operation
                ' name, wrapped in double quotes.
                oClient.Headers("SOAPAction") = """" & SERVICE_NAMESPACE & sOperation & """"
                ' WebClient uses this encoding both to turn the request string into bytes and to
                ' decode the response bytes into sResponse.
                oClient.Encoding = System.Text.Encoding.UTF8
                ' UploadString sends an HTTP POST by default and blocks until the whole response
                ' text has arrived.
                sResponse = oClient.UploadString(msAddress, oEnvelope.ToString())
            End Using

            Dim oBody As XElement = XElement.Parse(sResponse).Element(soap + "Body")
            ' A SOAP fault takes the place of the response element in the Body; its faultstring
            ' child has no namespace, hence the unqualified lookup.
            Dim oFault As XElement = oBody.Element(soap + "Fault")
            If oFault IsNot Nothing Then Throw New InvalidOperationException(CStr(oFault.Element("faultstring")))
            ' The response element is the operation name plus Response, for example
            ' GAGetInputsExResponse, and callers read their Result and array children from it;
            ' Nothing comes back when it is absent.
            Return oBody.Element(xs + (sOperation & "Response"))
        End Function

        ''' <summary>
        ''' Produces XML Schema text independent of the thread culture: CStr(True) would give True,
        ''' and a culture with a comma separator would write 1,5, and neither is valid xsd text.
        ''' </summary>
        Private Shared Function ToXml(ByVal oValue As Object) As String
            If oValue Is Nothing Then Return ""
            If TypeOf oValue Is Boolean Then Return Xml.XmlConvert.ToString(CBool(oValue))
            ' Unspecified writes the stored clock time with no offset and no time-zone conversion.
            If TypeOf oValue Is Date Then Return Xml.XmlConvert.ToString(CDate(oValue), Xml.XmlDateTimeSerializationMode.Unspecified)
            If TypeOf oValue Is Single Then Return Xml.XmlConvert.ToString(CSng(oValue))
            If TypeOf oValue Is Double Then Return Xml.XmlConvert.ToString(CDbl(oValue))
            ' Integers and strings fall through to invariant formatting; a string comes back as it
            ' is.
            Return Convert.ToString(oValue, Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' TArray must be a List(Of TItem) with a parameterless constructor, so the typed ArrayOf
        ''' lists can be created and filled here.
        ''' </summary>
        Private Shared Function ReadArray(Of TArray As {New, List(Of TItem)}, TItem)(ByVal oResponse As XElement, ByVal sName As String, ByVal delConvert As Func(Of String, TItem)) As TArray
            Dim oArray As New TArray()
            Dim oElement As XElement = oResponse.Element(XName.Get(sName, SERVICE_NAMESPACE))
            If oElement IsNot Nothing Then
                ' Every child is taken in document order, whatever its element name; oItem.Value
                ' is the concatenated text of that child.
                For Each oItem As XElement In oElement.Elements()
                    oArray.Add(delConvert(oItem.Value))
                Next
            End If
            Return oArray
        End Function

    End Class

End Namespace
