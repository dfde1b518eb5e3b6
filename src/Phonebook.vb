' Routes phonebook operations through four delegate fields to one of two back ends with matching
' signatures: SIM, which goes through PhoneController entry calls, and PDA, which uses the
' PocketOutlook contacts folder. Both back ends exchange records as the Entry structure. SaveData
' and LoadData store an Entry array in a binary file with a header followed by ID, name and phone
' for each record.
Imports System.Windows.Forms

Public Class Phonebook

	''' <summary>
	''' Callers switch back ends by assigning the SIM or PDA instance method with the same name to
	''' each field.
	''' </summary>
	Public Delegate Function AddEntryHandler(ByVal ID As Integer, ByVal name As String, ByVal phone As String) As Boolean
	Public AddEntry As AddEntryHandler
	Public Delegate Function DelEntryHandler(ByVal ID As Integer) As Boolean
	Public DelEntry As DelEntryHandler
	Public Delegate Function GetEntryHandler(ByVal ID As Integer) As Entry
	Public GetEntry As GetEntryHandler
	Public Delegate Function GetAllEntryHandler() As Entry()
	Public GetAllEntry As GetAllEntryHandler

	Public Structure Entry
		Public ID As Integer
		Public Name As String
		Public Phone As String
	End Structure

	Public Class SIM
		Public Function AddEntry(ByVal ID As Integer, ByVal name As String, ByVal phone As String) As Boolean
			Dim pb As PhoneController.PhonebookEntry
			pb = New PhoneController.PhonebookEntry
			pb.Index = ID
			' Names are run through EncodeUnicode here and DecodeUnicode on reading, so the two
			' must stay paired.
			pb.Name = EncodeUnicode(name)
			pb.Number = phone
			pb.Type = 129
			Return pc.AddPhonebookEntry(pb)
		End Function

		Public Function DelEntry(ByVal ID As Integer) As Boolean
			Return pc.DelPhonebookEntry(ID)
		End Function

		Public Function GetEntry(ByVal ID As Integer) As Entry
			Dim result As Entry
			Dim pb As PhoneController.PhonebookEntry
			result = New Entry
			pb = pc.GetPhonebookEntry(ID)
			' An Index of 0 is treated as an empty slot. The result then stays a default Entry
			' with ID 0 and Nothing strings.
			If pb.Index <> 0 Then
				result.Name = DecodeUnicode(pb.Name)
				result.ID = pb.Index
				result.Phone = pb.Number
			End If
			Return result
		End Function

		Public Function GetAllEntry() As Entry()
			Dim i As Integer
			Dim j As Integer
			Dim pbs As PhoneController.PhonebookStatus
			Dim pbe As PhoneController.PhonebookEntry
			Dim entries() As Entry
			WaitForm.lblStatus.Text = "获取SIM卡通讯薄"
			WaitForm.prgBar.Value = 0
			WaitForm.Show()
			Windows.Forms.Application.DoEvents()
			pbs = pc.GetCurrentPhoneBookStatus()
			' The array is sized to the used count. With Used 0 it is entries(0 To -1), an empty
			' array, and the loop never runs.
			ReDim entries(0 To pbs.Used - 1)
			i = 1
			j = 1
			' Slot i climbs from 1 and skips empty slots while j counts filled ones. With Used 2
			' and slots 1 and 3 occupied, it reads slots 1, 2 and 3, then stops.
			While j <= pbs.Used
				pbe = pc.GetPhonebookEntry(i)
				If pbe.Index <> 0 Then
					entries(j - 1).Name = DecodeUnicode(pbe.Name)
					entries(j - 1).ID = pbe.Index
					entries(j - 1).Phone = pbe.Number
					WaitForm.lblStatus.Text = "正在获取，请稍候: " & j & "/" & pbs.Used
					' Percent of filled entries read so far. For example, j = 1 of Used 4 gives
					' 25.
					WaitForm.prgBar.Value = j / pbs.Used * 100
					' DoEvents lets the wait form repaint between blocking slot reads.
					Windows.Forms.Application.DoEvents()
					j = j + 1
				End If
				i = i + 1
			End While
			WaitForm.Hide()
			Return entries
		End Function

	End Class

	Public Class PDA

		Public Function AddEntry(ByVal ID As Integer, ByVal name As String, ByVal phone As String) As Boolean
			Try
				Dim ol As New PocketOutlook.Application
				ol.Logon()
				'we get the Contacts
				Dim cons As PocketOutlook.ItemCollection
				cons = ol.GetDefaultFolder(PocketOutlook.OlDefaultFolders.olFolderContacts).Items
				Dim con As PocketOutlook.Contact
				' Contacts are addressed by 1-based position. An ID past Count adds a new contact,
				' and any other ID overwrites the contact at that position.
				If ID > cons.Count Then
					con = cons.Add
				Else
					con = cons.Item(ID)
				End If
				con.FileAs = name
				con.MobileTelephoneNumber = phone
				con.Save()
				ol.Logoff()
				Return True
			Catch ex As Exception
				' After the message, the function ends without Return, so it yields the default
				' value: False here, an empty Entry in GetEntry, and Nothing in GetAllEntry.
				MsgBox("Error:" & ex.ToString)
			End Try
		End Function

		Public Function DelEntry(ByVal ID As Integer) As Boolean
			Try
				Dim ol As New PocketOutlook.Application
				ol.Logon()
				'we get the Contacts
				Dim cons As PocketOutlook.ItemCollection
				cons = ol.GetDefaultFolder(PocketOutlook.OlDefaultFolders.olFolderContacts).Items
				Dim con As PocketOutlook.Contact
				con = cons.Item(ID)
				con.Delete()
				ol.Logoff()
				Return True
			Catch ex As Exception
				MsgBox("Error:" & ex.ToString)
			End Try
		End Function

		Public Function GetEntry(ByVal ID As Integer) As Entry
			Try
				Dim ol As New PocketOutlook.Application
				ol.Logon()
				'we get the Contacts
				Dim cons As PocketOutlook.ItemCollection
				cons = ol.GetDefaultFolder(PocketOutlook.OlDefaultFolders.olFolderContacts).Items
				Dim con As PocketOutlook.Contact
				Dim result As Entry
				result = New Entry
				con = cons.Item(ID)
				Me.GetNameAndPhone(con, result.Name, result.Phone)
				result.ID = ID
				ol.Logoff()
				Return result
			Catch ex As Exception
				MsgBox("Error:" & ex.ToString)
			End Try
		End Function

		Public Function GetAllEntry() As Entry()
			Try
				Dim ol As New PocketOutlook.Application
				ol.Logon()
				'we get the Contacts
				Dim cons As PocketOutlook.ItemCollection
				cons = ol.GetDefaultFolder(PocketOutlook.OlDefaultFolders.olFolderContacts).Items
				Dim con As PocketOutlook.Contact
				Dim entries() As Entry
				ReDim entries(0 To cons.Count - 1)
				Dim i As Integer
				For i = 0 To cons.Count - 1
					con = cons.Item(i + 1)
					Me.GetNameAndPhone(con, entries(i).Name, entries(i).Phone)
					' IDs are positions in the Items collection, matching what GetEntry and
					' DelEntry pass to Item.
					entries(i).ID = i + 1
				Next
				ol.Logoff()
				Return entries
			Catch ex As Exception
				MsgBox("Error:" & ex.ToString)
			End Try
		End Function

		''' <summary>
		''' Phone is chosen in the order business, mobile, home. When all three are empty, the ByRef
		''' phone keeps its prior value.
		''' </summary>
		Private Sub GetNameAndPhone(ByVal pa As PocketOutlook.Contact, ByRef nameColValue As String, ByRef phone As String)
			nameColValue = pa.FileAs
			If pa.BusinessTelephoneNumber.Length Then
				phone = pa.BusinessTelephoneNumber
			Else
				If pa.MobileTelephoneNumber.Length Then
					phone = pa.MobileTelephoneNumber
				Else
					If pa.HomeTelephoneNumber.Length Then
						phone = pa.HomeTelephoneNumber
					End If
				End If
			End If
		End Sub

	End Class

	Public Shared Sub SaveData(ByVal filePath As String, ByVal data() As Entry)
		Dim fs As System.IO.FileStream
		Dim bw As System.IO.BinaryWriter
		Dim i As Integer
		' Returns before creating the file whenever globalData.PhonebookEntry is Nothing, whatever
		' data holds.
		If globalData.PhonebookEntry Is Nothing Then Exit Sub
		fs = New System.IO.FileStream(filePath, System.IO.FileMode.Create)
		bw = New System.IO.BinaryWriter(fs, System.Text.Encoding.UTF8)
		' With data Nothing, the file is left created but empty, and LoadData returns Nothing for
		' a zero-length file.
		If data Is Nothing Then
			bw.Close()
			Exit Sub
		End If
		' The header is the last index, not the count. For example, three entries write 2.
		bw.Write(data.Length - 1)
		For i = 0 To data.Length - 1
			bw.Write(data(i).ID)
			' BinaryWriter writes each string length-prefixed in UTF-8, and LoadData reads it back
			' with ReadString.
			bw.Write(data(i).Name)
			bw.Write(data(i).Phone)
		Next
		bw.Close()
	End Sub

	Public Shared Function LoadData(ByVal filePath As String) As Entry()
		If Not (System.IO.File.Exists(filePath)) Then Return Nothing
		Dim fs As New System.IO.FileStream(filePath, System.IO.FileMode.Open)
		If fs.Length = 0 Then
			fs.Close()
			Return Nothing
		End If
		Dim br As System.IO.BinaryReader
		br = New System.IO.BinaryReader(fs, System.Text.Encoding.UTF8)
		Dim length As Integer
		length = br.ReadInt32()
		Dim entries() As Entry
		' Bounds 0 To length give length+1 slots. A header of 2 restores three entries.
		ReDim entries(0 To length)
		Dim i As Integer
		For i = 0 To length
			entries(i).ID = br.ReadInt32()
			entries(i).Name = br.ReadString()
			entries(i).Phone = br.ReadString()
		Next
		br.Close()
		Return entries
	End Function

End Class
