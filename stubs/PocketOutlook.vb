' Stand-in for PocketOutlook, the contact store of the Pocket PC's Pocket Outlook (a host program).
' The contacts live in memory for the run and every Application shares them.
Namespace PocketOutlook

    Public Enum OlDefaultFolders
        olFolderContacts = 10
    End Enum

    Public Class Application
        Private Shared mContacts As New Folder

        Public Sub Logon()
        End Sub

        Public Sub Logoff()
        End Sub

        ''' <summary>
        ''' The folder argument is ignored and the contacts folder comes back for any value, unlike
        ''' Pocket Outlook, which gives other default folders such as calendar or tasks.
        ''' </summary>
        Public Function GetDefaultFolder(ByVal folder As OlDefaultFolders) As Folder
            Return mContacts
        End Function
    End Class

    Public Class Folder
        Public ReadOnly Items As New ItemCollection
    End Class

    Public Class ItemCollection
        Friend ReadOnly List As New System.Collections.Generic.List(Of Contact)

        Public ReadOnly Property Count() As Integer
            Get
                Return List.Count
            End Get
        End Property

        Public Function Add() As Contact
            Return New Contact(Me)
        End Function

        Public Function Item(ByVal index As Integer) As Contact
            Return List(index - 1)
        End Function
    End Class

    Public Class Contact
        Private mOwner As ItemCollection
        Public FileAs As String = String.Empty
        Public MobileTelephoneNumber As String = String.Empty
        Public BusinessTelephoneNumber As String = String.Empty
        Public HomeTelephoneNumber As String = String.Empty

        Friend Sub New(ByVal owner As ItemCollection)
            mOwner = owner
        End Sub

        Public Sub Save()
            If Not mOwner.List.Contains(Me) Then mOwner.List.Add(Me)
        End Sub

        Public Sub Delete()
            mOwner.List.Remove(Me)
        End Sub
    End Class

End Namespace
