Imports System.Collections.Generic
Imports VisualCron
Imports VisualCron.MessageClass
Imports VisualCron.SecSettingClass
Imports VisualCron.SecPermissionsClass
Imports VisualCron.SecUserClass

Namespace VisualCronAPI
	<ComClass()> _
	Public Class Certificates

		Public Sub New(s As Server)
			Me._server = s
		End Sub

		''' <summary>
		''' This exception is thrown if no certificate match the id provided
		''' </summary>
		''' <remarks></remarks>
		<DoNotObfuscate()>
		Public Class CertificateNotFoundException
			Inherits Exception

			Public Sub New(ByVal id As String)
				MyBase.New("" & id & StringDecoder.v("IAB3AGEAcwAgAG4AbwB0ACAAZgBvAHUAbgBkAC4A"))
			End Sub
		End Class

		Public Delegate Sub DelegateOnCertificateAdded(ByVal cc As CertificateClass)
		Public Delegate Sub DelegateOnCertificateRemoved(ByVal cc As CertificateClass)
		Public Delegate Sub DelegateOnCertificateUpdated(ByVal cc As CertificateClass)

		''' <summary>
		''' Occurs when a new certificate is added
		''' </summary>
		''' <param name="cc">The certificate parameter is the added certificate</param>
		''' <remarks></remarks>
		Public Event EventOnCertificateAdded As DelegateOnCertificateAdded

		''' <summary>
		''' Occurs when a certificate is removed
		''' </summary>
		''' <param name="cc">The certificate parameter is the removed certificate</param>
		''' <remarks></remarks>
		Public Event EventOnCertificateRemoved As DelegateOnCertificateRemoved

		''' <summary>
		''' Occurs when a certificate is updated
		''' </summary>
		''' <param name="cc">The certificate parameter is the updated certificate</param>
		''' <remarks></remarks>
		Public Event EventOnCredentialUpdated As DelegateOnCertificateUpdated

		Friend _server As Server

		Friend Shared _syncLock As Object = New Object

		''' <summary>
		''' Adds a certificate to the server. If the certificate already exists it will be overwritten.
		''' </summary>
		''' <param name="cc">The certificate to be added</param>
		''' <returns>CertificateClass (may be null in case of failure)</returns>
		''' <remarks></remarks>
		Function AddUpdate(cc As CertificateClass) As CertificateClass
			If Not _server.Permissions.HasPermission(_server._loggedUser.Sec.Certificates.Add) Then
				Return Nothing
			End If

			Dim m As New MessageClass
			m.MessageType = MessageClass.MType.CertificateAdd
			m.Certificate = cc
			Dim id As String = m.SetId
			Dim c As CertificateClass
			If _server.Send(m) Then
				Try
					c = DirectCast(_server.WaitForReply(id), CertificateClass)
				Catch ex2 As Server.ReplyTimeoutException
					c = Nothing
				End Try
				Return c
			End If
			Return Nothing
		End Function

		Private _certificateCache As New Dictionary(Of String, CertificateClass)

		Friend Function GetCertificateCache() As Dictionary(Of String, CertificateClass)
			Return _certificateCache
		End Function

		Friend Sub SetCertificateCache(ByVal value As Dictionary(Of String, CertificateClass))
			_certificateCache = value
		End Sub

		Friend Function StoreCertificate(ByVal c As CertificateClass) As Boolean
			SyncLock _syncLock
				If GetCertificateCache().ContainsKey(c.Id) Then
					GetCertificateCache()(c.Id) = c
					RaiseEvent EventOnCredentialUpdated(c)
				Else
					GetCertificateCache().Add(c.Id, c)
					RaiseEvent EventOnCertificateAdded(c)
				End If
			End SyncLock
			Return True
		End Function

		Friend Sub StoreCertificates(ByVal c As List(Of CertificateClass))
			For Each cc As CertificateClass In c
				Me.StoreCertificate(cc)
			Next
		End Sub

		Friend Function RemoveFromCache(ByVal c As CertificateClass) As Boolean
			SyncLock _syncLock
				If GetCertificateCache().ContainsKey(c.Id) Then
					GetCertificateCache().Remove(c.Id)
					RaiseEvent EventOnCertificateRemoved(c)
				Else
					Return False
				End If
			End SyncLock
			Return True
		End Function

		Friend Function RemoveAllFromCache() As Boolean
			Try
				For Each cc As CertificateClass In Me.GetAll
					Me.RemoveFromCache(cc)
				Next
			Catch ex As Exception
				LogAPI.WriteLogEntry(LogAPI.LogEventType.Warning, StringDecoder.v("RQByAHIAbwByACAAaQBuACAAXwBSAGUAbQBvAHYAZQBBAGwAbAAsACAAZQB4ADoAIAA=") & ex.ToString())
				Return False
			End Try
			Return True
		End Function

		Friend Function RemoveCachedById(ByVal s As String) As Boolean
			If GetCertificateCache().ContainsKey(s) Then
				Dim c As CertificateClass = GetCertificateCache()(s)
				Return Me.RemoveFromCache(c)
			End If
			Return False
		End Function

		''' <summary>
		''' Gets all certificates
		''' </summary>
		''' <returns>ArrayList of CertificateClass</returns>
		''' <remarks></remarks>
		Public Function GetAll() As ArrayList
			If Not _server.Permissions.HasPermission(_server._loggedUser.Sec.Certificates.Read) Then
				Return Nothing
			End If

			Dim al As New ArrayList
			Dim c As CertificateClass
			SyncLock _syncLock
				For Each c In GetCertificateCache().Values
					al.Add(c)
				Next
			End SyncLock
			Return al
		End Function

		''' <summary>
		''' Get specific certificate
		''' </summary>
		''' <param name="certificateId">The id of the cerificate</param>
		''' <returns>CertificateClass</returns>
		''' <remarks></remarks>
		Public Function [Get](certificateId As String) As CertificateClass
			If Not _server.Permissions.HasPermission(_server._loggedUser.Sec.Certificates.Read) Then
				Return Nothing
			End If

			SyncLock _syncLock
				If GetCertificateCache().ContainsKey(certificateId) Then
					Return GetCertificateCache()(certificateId)
				End If
			End SyncLock
			Dim ex As New CertificateNotFoundException(certificateId)
			ExceptionHandler.RaiseException(ex)
			Return Nothing
		End Function

		''' <summary>
		''' Removes a certificate
		''' </summary>
		''' <param name="cc">The certificate to remove</param>
		''' <returns>System.Boolean. True if successful or false on failure</returns>
		''' <remarks></remarks>
		Public Function Remove(cc As CertificateClass) As Boolean
			Return Me.Remove(cc.Id)
		End Function

		''' <summary>
		''' Removes a certificate
		''' </summary>
		''' <param name="certificateId">The id of the certificate to remove</param>
		''' <returns>System.Boolean. True if successful or false on failure</returns>
		''' <remarks></remarks>
		Public Function Remove(certificateId As String) As Boolean
			If Not _server.Permissions.HasPermission(_server._loggedUser.Sec.Certificates.Delete) Then
				Return False
			End If

			Dim m As New MessageClass
			m.MessageType = MessageClass.MType.CertificateDelete
			m.CertificateDelete = New CertificateDeleteClass()
			m.CertificateDelete.Id = certificateId
			Dim id As String = m.SetId
			Dim success As Boolean
			If _server.Send(m) Then
				Try
					success = DirectCast(_server.WaitForReply(id), Boolean)
				Catch ex2 As Server.ReplyTimeoutException
					success = False
				End Try
				Return success
			End If
			Return False
		End Function

		''' <summary>
		''' Check if certificate exists
		''' </summary>
		''' <param name="strCertificateId">Id of the certificate</param>
		''' <returns>System.Boolean. True if successful or false on failure.</returns>
		''' <remarks></remarks>
		Public Function Contains(strCertificateId As String) As Boolean
			SyncLock _syncLock
				If GetCertificateCache().ContainsKey(strCertificateId) Then
					Return True
				End If
				Return False
			End SyncLock
		End Function

	End Class
End Namespace
