Imports System
Imports System.Net
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.ComponentModel
Imports System.Web
Imports EldeLin

''' -----------------------------------------------------------------------------
''' Project	 : OSUtility
''' Class	 : CInet
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Handle all internet functionality.  Handles sending data to a asp server (ex PostToMerchant)
''' HTTP GET and POST commands.  Also handles saving cookies between commands.
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class CInet
	Implements IDisposable

#Region " Private Classes "

	''' <summary>
	''' Helper class to maintain request state from initial request
	''' </summary>
	''' <remarks>
	''' Wraps async calls
	''' </remarks>
	Private Class CRequestState

#Region " Private Constants "

		Private Const BUFFER_SIZE As Int32 = 1024

#End Region

#Region " Private Member Variables "

		Private moRequestData As StringBuilder
		Private mabReadBuffer(BUFFER_SIZE) As Byte
		Private moWebRequest As WebRequest = Nothing
		Private moWebResponse As WebResponse
		Private moResponseStream As IO.Stream = Nothing

#End Region

#Region " Public Constructors "

		Public Sub New()
			moRequestData = New StringBuilder("")
		End Sub

#End Region

#Region " Public Properties "

		'------------------------------------------------------------------
		' Name: WebRequest
		' Manages requests to the internet
		'------------------------------------------------------------------
		Public Property WebRequest() As WebRequest
			Get
				Return moWebRequest
			End Get
			Set(ByVal Value As WebRequest)
				moWebRequest = Value
			End Set
		End Property

		'------------------------------------------------------------------
		' Name: WebResponse
		' Manages responses from the internet
		'------------------------------------------------------------------
		Public Property WebResponse() As WebResponse
			Get
				Return moWebResponse
			End Get
			Set(ByVal Value As WebResponse)
				moWebResponse = Value
			End Set
		End Property

		'------------------------------------------------------------------
		' Name: ResponseStream
		' Manages the response stream from the internet
		'------------------------------------------------------------------
		Public Property ResponseStream() As IO.Stream
			Get
				Return moResponseStream
			End Get
			Set(ByVal Value As IO.Stream)
				moResponseStream = Value
			End Set
		End Property

		'------------------------------------------------------------------
		' Name: ReadBuffer
		' manages the byte array of data being read from the internet
		'------------------------------------------------------------------
		Public Property ReadBuffer() As Byte()
			Get
				Return mabReadBuffer
			End Get
			Set(ByVal Value() As Byte)
				mabReadBuffer = Value
			End Set
		End Property

		'------------------------------------------------------------------
		' Name: RequestData
		' Manages the request data to the internet
		'------------------------------------------------------------------
		Public Property RequestData() As StringBuilder
			Get
				Return moRequestData
			End Get
			Set(ByVal Value As StringBuilder)
				moRequestData = Value
			End Set
		End Property

		Public ReadOnly Property BufferSize() As Int32
			Get
				Return BUFFER_SIZE
			End Get
		End Property

		Public ReadOnly Property Offset() As Int32
			Get
				Return 0
			End Get
		End Property

#End Region

	End Class

#End Region

#Region " Private Member Variables "

	Private moCookies As CookieContainer
	Private msResponse As String
	Private mcolParamValues As Collections.Specialized.NameValueCollection
	Private moResetEvent As ManualResetEvent
	Private mbErrorsOccurred As Boolean
	Private mnTimeout As Integer
	Private mbEncoding As Boolean
	Private mbDisableDSLCertificate As Boolean
	Private mbReadFailed As Boolean
	Private sslFailureCallback As System.Net.Security.RemoteCertificateValidationCallback

#End Region

#Region " Public Constructors "

	''' <summary>
	''' nTimeout is in seconds. bEncoding posts the values URL-encoded as name=value pairs;
	''' without it the values are posted as they are, one after another.
	''' </summary>
	Public Sub New(ByVal nTimeout As Integer, ByVal bEncoding As Boolean)
		moCookies = New CookieContainer
		moResetEvent = New ManualResetEvent(False)
		mnTimeout = nTimeout
		mbEncoding = bEncoding
	End Sub

#End Region

#Region " Public Events "

	Public Event StatusUpdate(ByVal sMsg As String)

#End Region

#Region " Dispose "

	'------------------------------------------------------------------
	' Name: Dispose
	' Public method called before separate class terminate. Allows
	' us to use holder.dispose()
	'------------------------------------------------------------------
	Public Sub Dispose() Implements IDisposable.Dispose

		Dim s As String = String.Empty
		Try
			moCookies = Nothing
			moResetEvent = Nothing
			mcolParamValues = Nothing
			System.GC.SuppressFinalize(Me)
		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, s)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s)
		End Try

	End Sub

#End Region

#Region " GET Data "

	''' <summary>
	''' Send the user to the URL
	''' </summary>
	''' <param name="sURL">Text of the url to go to</param>
	''' <param name="bError">true if there was an error returned by the internet</param>
	''' <remarks>
	''' </remarks>
	Public Function ReadURL(ByVal sURL As String, _
				ByRef bError As Boolean) As String

		Dim s As String = String.Empty
		Try

			Dim oClient As New WebClient
			Dim now As DateTime = DateAndTime.Now
			Dim nTimeOut As Int32 = Math.Max(mnTimeout, gnInternetTimeOut)

			msResponse = Nothing
			mbReadFailed = False

			AddHandler oClient.DownloadStringCompleted, AddressOf DownloadStringAsyncCallback

			' Have the internet calls ignore the certificate validation when it is disabled
			If mbDisableDSLCertificate Then
				ServicePointManager.ServerCertificateValidationCallback = sslFailureCallback
			End If

			Try
				oClient.DownloadStringAsync(New Uri(sURL))

				While (msResponse Is Nothing)
					If goProcess IsNot Nothing Then
						goProcess.DoEvents(False)

					Else : Application.DoEvents()

					End If
					Threading.Thread.Sleep(10)
					If TimeSpan.FromSeconds(nTimeOut) < Date.Now.Subtract(now) Then
						oClient.CancelAsync()
					End If
				End While

				'Report whether the read failed
				bError = mbReadFailed

			Catch ex As Exception
				Log("ReadURL failed: " & ex.Message & vbNewLine & "Error URL=" & sURL)
				bError = True

			Finally
				If mbDisableDSLCertificate Then
					ServicePointManager.ServerCertificateValidationCallback = Nothing
				End If

			End Try

			oClient.Dispose()
			RemoveHandler oClient.DownloadStringCompleted, AddressOf DownloadStringAsyncCallback

			If msResponse Is Nothing Then msResponse = ""

			Return msResponse

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, s)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s)
		End Try

	End Function

	''' <summary>
	''' Callback for any async request calls
	''' </summary>
	''' <param name="sender">==Object calling this procedure</param>
	''' <param name="e">Inet Event handler object</param>
	''' <remarks>
	''' Also checks to make sure the call wasn't a CANCEL.  i.e.: Cancel was clicked
	''' </remarks>
	Private Sub DownloadStringAsyncCallback(ByVal sender As Object, _
		ByVal e As System.Net.DownloadStringCompletedEventArgs)

		Dim s As String = String.Empty
		Try
			If e.Cancelled OrElse e.Error IsNot Nothing Then
				mbReadFailed = True
				msResponse = ""
			ElseIf e.Result Is Nothing Then
				msResponse = ""
			Else : msResponse = e.Result
			End If
		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, s)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, True)
		End Try

	End Sub

#End Region

#Region " Post Data "

	''' <summary>
	''' Post the collection of key value pairs
	''' </summary>
	''' <param name="sURL">The URL to post the values at</param>
	''' <param name="colParamValues">The collection of key value pairs to post</param>
	''' <returns>String</returns>
	''' <remarks>
	''' Maintains Cookies via Cookie Container
	''' </remarks>
	Public Function PostData(ByVal sURL As String, _
				ByVal colParamValues As Collections.Specialized.NameValueCollection) As String

		Dim s As String = String.Empty
		Try

			Try

				Dim oURI As New Uri(sURL)
				Dim oState As New CRequestState
				Dim oHTTPReq As HttpWebRequest

				msResponse = Nothing
				moResetEvent.Reset() 'set the initial state of the re-set event
				RaiseEvent StatusUpdate("Setting up Request.")

				mcolParamValues = colParamValues

				oHTTPReq = CType(HttpWebRequest.Create(oURI), HttpWebRequest)
				oHTTPReq.CookieContainer = moCookies
				oHTTPReq.Method = "POST"
				oHTTPReq.UserAgent = "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.1)"
				oHTTPReq.ContentType = "application/x-www-form-urlencoded"

				RaiseEvent StatusUpdate("Sending Request.")

				oState.WebRequest = oHTTPReq

				SubmitRequestCallback(oHTTPReq.GetRequestStream)

				RaiseEvent StatusUpdate("Updating Cookies.")
				UpdateCookies(oURI, oHTTPReq.CookieContainer.GetCookies(oURI))

				RaiseEvent StatusUpdate("Receiving Response.")

				ThreadPool.RegisterWaitForSingleObject(oHTTPReq.BeginGetResponse(AddressOf GetResponseCallback, oState).AsyncWaitHandle, AddressOf ResponseTimeoutCallback, oHTTPReq, mnTimeout * 1000, True)

				moResetEvent.WaitOne()

				While (msResponse Is Nothing)
					If goProcess IsNot Nothing Then
						goProcess.DoEvents(False)
					Else : System.Windows.Forms.Application.DoEvents()
					End If
					Threading.Thread.Sleep(1)
				End While

				If oState.WebResponse IsNot Nothing Then oState.WebResponse.Close()

				RaiseEvent StatusUpdate("Response Received.")

				Return msResponse

			Catch ex As Exception
				msResponse = ""
				mbErrorsOccurred = True

				If TypeOf ex Is WebException Then
					' do we care if a post fails
				Else : Throw ex
				End If

				Return ""

			End Try

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, s)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s)
		End Try

	End Function

#End Region

#Region " Post Asynch Call Backs "

	''' <summary>
	''' Callback to handle sending data to the internet (execute the actual post)
	''' </summary>
	''' <param name="oPostStream"></param>
	''' <remarks>
	''' </remarks>
	Private Sub SubmitRequestCallback(ByVal oPostStream As Stream)

		Try

			Dim sPostString As String = ""
			Dim abBytes() As Byte

			If mcolParamValues IsNot Nothing Then
				Dim i As Integer
				If mbEncoding Then
					For i = 0 To mcolParamValues.Count - 1
						If i < mcolParamValues.Count - 1 Then
							sPostString &= BuildParam(mcolParamValues.GetKey(i), mcolParamValues.Item(i), False)
						Else : sPostString &= BuildParam(mcolParamValues.GetKey(i), mcolParamValues.Item(i), True)
						End If
					Next i
				Else
					For i = 0 To mcolParamValues.Count - 1
						sPostString &= mcolParamValues.Item(i)
					Next i
				End If
			End If

			abBytes = System.Text.Encoding.ASCII.GetBytes(sPostString)
			oPostStream.Write(abBytes, 0, sPostString.Length)

			oPostStream.Close()

		Catch ex As Exception
			msResponse = ""
			mbErrorsOccurred = True

			If TypeOf ex Is WebException Then
				' do we care if a post fails
			Else : Throw ex
			End If

		Finally
			If moResetEvent IsNot Nothing Then
				moResetEvent.Set()
			End If

		End Try

	End Sub

	''' <summary>
	''' Handle the response from the server for a post
	''' </summary>
	''' <param name="oResult"></param>
	''' <remarks>
	''' </remarks>
	Private Sub GetResponseCallback(ByVal oResult As IAsyncResult)

		Try

			Dim oState As CRequestState = CType(oResult.AsyncState, CRequestState)
			Dim oHTTPReq As HttpWebRequest = CType(oState.WebRequest, HttpWebRequest)
			Dim oResponseStream As IO.Stream

			' end the asynchronous call and get the WebResponse
			oState.WebResponse = CType(oHTTPReq.EndGetResponse(oResult), HttpWebResponse)
			oResponseStream = oState.WebResponse.GetResponseStream()
			oState.ResponseStream = oResponseStream

			' the response stream is returned, begin the async read
			oResponseStream.BeginRead(oState.ReadBuffer, 0, 1024, New AsyncCallback(AddressOf ReadResponseCallback), oState)

		Catch ex As Exception
			msResponse = ""
			mbErrorsOccurred = True

			If TypeOf ex Is WebException Then
				' do we care if a post fails

			Else : Log("PostData response failed: " & ex.Message)

			End If

		Finally

			If moResetEvent IsNot Nothing Then
				moResetEvent.Set()
			End If

		End Try

	End Sub

	''' <summary>
	''' Handle reading the response from the call to read the response stream
	''' </summary>
	''' <param name="oResult"></param>
	''' <remarks>
	''' </remarks>
	Private Sub ReadResponseCallback(ByVal oResult As IAsyncResult)

		Try

			Dim oState As CRequestState = CType(oResult.AsyncState, CRequestState)
			Dim oResponseStream As IO.Stream = oState.ResponseStream
			Dim nBytesRead As Integer

			nBytesRead = oResponseStream.EndRead(oResult)

			If nBytesRead > 0 Then
				oState.RequestData.Append(System.Text.Encoding.ASCII.GetString(oState.ReadBuffer, 0, nBytesRead))
				oResponseStream.BeginRead(oState.ReadBuffer, oState.Offset, oState.BufferSize, New AsyncCallback(AddressOf ReadResponseCallback), oState)
			Else
				msResponse = oState.RequestData.ToString
				oResponseStream.Close()
			End If

		Catch ex As Exception
			msResponse = ""
			mbErrorsOccurred = True

			If TypeOf ex Is WebException Then
				' do we care if a post fails

			Else : Log("PostData response failed: " & ex.Message)

			End If

		Finally

			If moResetEvent IsNot Nothing Then
				moResetEvent.Set()
			End If

		End Try

	End Sub

	''' <summary>
	''' Handle a timeout with setting a failure on the request if we time out the connection
	''' </summary>
	''' <param name="oState"></param>
	''' <param name="bTimedOut"></param>
	''' <remarks>
	''' </remarks>
	Private Sub ResponseTimeoutCallback(ByVal oState As Object, _
				ByVal bTimedOut As Boolean)

		If bTimedOut Then
			Dim oHTTPReq As HttpWebRequest = CType(oState, HttpWebRequest)

			If oHTTPReq IsNot Nothing Then
				msResponse = ""
				oHTTPReq.Abort()
			End If
		End If

	End Sub

#End Region

#Region " Support Functions "

	''' <summary>
	''' Build a parameter from a key value pair to the format needed for post
	''' </summary>
	''' <param name="sParamName">The name of the parameter</param>
	''' <param name="sParamValue">The value of the parameter</param>
	''' <param name="bLast">true if its the last parameter (no & at end then)</param>
	''' <returns>String</returns>
	''' <remarks>
	''' </remarks>
	Private Function BuildParam(ByVal sParamName As String, ByVal sParamValue As String, _
				ByVal bLast As Boolean) As String

		Return HttpUtility.UrlEncode(sParamName) & "=" & HttpUtility.UrlEncode(sParamValue) & IIf(bLast = False, "&", "")

	End Function

	''' <summary>
	''' Encode a URL
	''' </summary>
	''' <param name="sUrl">The url to encode</param>
	''' <returns>String</returns>
	''' <remarks>
	''' </remarks>
	Public Shared Function UrlEncode(ByVal sUrl As String) As String

		Dim s As String = String.Empty
		Try

			Return HttpUtility.UrlEncode(sUrl)

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, s)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s)
		End Try

	End Function

#End Region

#Region " Cookie Handling "

	''' <summary>
	''' Clears the cookie container
	''' </summary>
	''' <remarks>
	''' </remarks>
	Public Sub ClearCookies()

		Dim s As String = String.Empty
		Try

			moCookies = New CookieContainer

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, s)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s)
		End Try

	End Sub

	''' <summary>
	''' Manages the cookie container with cookies being returned on requests
	''' </summary>
	''' <param name="oURI">Cookie container is by URI</param>
	''' <param name="colCookies">The cookie collection to add to the container</param>
	''' <remarks>
	''' </remarks>
	Private Sub UpdateCookies(ByVal oURI As Uri, ByVal colCookies As CookieCollection)

		Dim colUpdater As CookieCollection = moCookies.GetCookies(oURI)
		Dim oCookie As Cookie

		For Each oCookie In colCookies
			colUpdater.Add(oCookie)
		Next
	End Sub

#End Region

#Region " DisableDSLCertificate "

	'''------------------------------------------------------------------------------------------------------------------
	''' <summary>
	''' Property in the inet class
	''' </summary>
	'''------------------------------------------------------------------------------------------------------------------
	Public Property DisableDSLCertificate() As Boolean
		Set(ByVal Value As Boolean)
			mbDisableDSLCertificate = Value
		End Set
		Get
			Dim s As String = String.Empty
			Try
				Return mbDisableDSLCertificate
			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, s)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s)
			End Try
		End Get
	End Property

#End Region

#Region " ConnectionError "

	'''------------------------------------------------------------------------------------------------------------------
	''' <summary>
	''' Property In the inet class
	''' </summary>
	'''------------------------------------------------------------------------------------------------------------------
	Public Property ConnectionError() As Boolean
		Set(ByVal Value As Boolean)
			mbErrorsOccurred = Value
		End Set
		Get
			Dim s As String = String.Empty
			Try
				Return mbErrorsOccurred
			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, s)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s)
			End Try
		End Get
	End Property

#End Region

#Region " ConnectionTimeout "

	'''------------------------------------------------------------------------------------------------------------------
	''' <summary>
	''' Property in the inet class
	''' </summary>
	'''------------------------------------------------------------------------------------------------------------------
	Public Property ConnectionTimeout() As Integer
		Set(ByVal Value As Integer)
			mnTimeout = Value
		End Set
		Get
			Dim s As String = String.Empty
			Try
				Return mnTimeout
			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, s)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s)
			End Try
		End Get
	End Property

#End Region

#Region " FileDownLoad "

	''' <summary>
	''' Download the file from the internet
	''' </summary>
	''' <param name="sFileURL">The file to download URL</param>
	''' <param name="sLocalFile">The local file to download to</param>
	''' <returns>Boolean</returns>
	''' <remarks>
	''' </remarks>
	Public Function FileDownLoad(ByVal sFileURL As String, ByVal sLocalFile As String, _
			ByRef bNotFound As Boolean) As Boolean

		Dim s As String = String.Empty
		Try

			Dim oClient As New WebClient

			Try
				oClient.DownloadFile(sFileURL, sLocalFile)

				Return True

			Catch ex As Exception
				mbErrorsOccurred = True

				If TypeOf ex Is WebException Then
					bNotFound = True	'Return file not found
				Else : Throw ex
				End If

				Return False

			Finally
				oClient.Dispose()

			End Try

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, s)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s)
		End Try

	End Function

	''' <summary>
	''' Download a file async.
	''' </summary>
	''' <param name="sFileURL">File location of where to read the file from</param>
	''' <param name="sLocalFile">File location of where to download file to</param>
	''' <param name="oUserData">Any data needed for client event handling</param>
	''' <param name="oProgressDelegate">Delegate to handle progress updates</param>
	''' <param name="oCompletedDelegate">Delegate for completion</param>
	''' <returns>WebClient</returns>
	''' <remarks>
	''' </remarks>
	Public Function FileDownloadAsync(ByVal sFileURL As String, _
			ByVal sLocalFile As String, _
			ByVal oUserData As Object, _
			ByVal oProgressDelegate As DownloadProgressChangedEventHandler, _
			ByVal oCompletedDelegate As AsyncCompletedEventHandler) As WebClient

		Dim oClient As New WebClient

		Try

			AddHandler oClient.DownloadFileCompleted, oCompletedDelegate
			AddHandler oClient.DownloadProgressChanged, oProgressDelegate

			oClient.DownloadFileAsync(New Uri(sFileURL), sLocalFile, oUserData)

			Return oClient

		Catch ex As Exception
			mbErrorsOccurred = True
			Throw

		End Try

	End Function

#End Region

#Region " RemoteFileSize "

	Public Shared Function RemoteFileSize(ByVal sURL As String, _
										ByVal nTimeout As Int32) As Long

		Dim s As String = String.Empty
		Try

			Dim oFS As WebResponse
			Dim nSize As Long = 0

			Dim oReq As WebRequest = WebRequest.Create(sURL)
			oReq.Method = "HEAD"
			oReq.Timeout = nTimeout * 1000

			oFS = oReq.GetResponse

			Try
				If Long.TryParse(oFS.Headers.Get("Content-Length"), nSize) = True Then
					Return nSize
				Else : Return -1
				End If

			Finally
				oFS.Close()

			End Try

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, s)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s)
		End Try

	End Function

#End Region

End Class
