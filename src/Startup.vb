' Holds the program's shared state: a line terminal and phone controller with events, the wait
' form, the data file paths under the executable's folder, and one settings object with the
' phonebook. main centres the wait form, makes sure the data folder exists, loads settings and the
' phonebook, then runs the send window until it closes. After that it shuts the line down and
' writes the phonebook and settings back. Settings are six lines in setup.txt, and LoadSetting and
' SaveSetting must keep the same order. Incoming messages from the controller are logged to the
' history and passed to the send window.
Imports System.IO

Module Startup
    Public WithEvents lt As New LineTerminal
    Public WithEvents pc As New PhoneController

Public WaitForm As New frmWait

''' <summary>
''' pbDataPath and setupFile are built from this value, so it must stay declared above them.
''' </summary>
Public dataPath As String = Global.PocketSMS.globalDatas.GetApplicationStartupDirectory() + "\data"
Public pbDataPath As String = dataPath + "\phonebook.dat"
Public setupFile As String = dataPath + "\setup.txt"

Public Class globalDatas
    Public Port As String
    Public Baudrate As OpenNETCF.IO.Serial.BaudRates
    Public ModelID As String
    Public IMSI As String
    Public ServiceCenter As String
    Public OwnNumber As String
    Public PhonebookEntry() As Phonebook.Entry
    Public RecentSent As New Hashtable

    ''' <summary>
    ''' Matches in both directions by substring, and the first hit wins: an entry phone "5551234"
    ''' matches the number "+15551234". An entry whose Phone is empty matches any number. With no
    ''' phonebook or no hit, the number itself comes back.
    ''' </summary>
    Public Function SearchName(ByVal number As String) As String
        If PhonebookEntry Is Nothing Then Return number
        For i As Integer = 0 To globalData.PhonebookEntry.Length - 1
            If PhonebookEntry(i).Phone.IndexOf(number) >= 0 Or _
            number.IndexOf(PhonebookEntry(i).Phone) >= 0 Then _
            Return PhonebookEntry(i).Name
        Next
        Return number
    End Function

    ''' <summary>
    ''' Returns the phone of the first entry whose name contains the text, otherwise the text
    ''' unchanged.
    ''' </summary>
    Public Function SearchNumber(ByVal name As String) As String
        If PhonebookEntry Is Nothing Then Return name
        For i As Integer = 0 To globalData.PhonebookEntry.Length - 1
            If globalData.PhonebookEntry(i).Name.IndexOf(name) >= 0 Then _
                Return globalData.PhonebookEntry(i).Phone
        Next
        Return name
    End Function

    ''' <summary>
    ''' A copy of the settings; the copy shares the phonebook array and RecentSent.
    ''' </summary>
    Public Function Clone() As globalDatas
        Return CType(MemberwiseClone(), globalDatas)
    End Function
End Class
Public globalData As New globalDatas
Public phoneInited As Boolean

Public SendSMSForm As New SendSMSForm

Public Sub main()
    WaitForm.Height = 53
    WaitForm.Width = 233
    Dim Y As Integer
    Dim X As Integer
    ' The division gives a fraction that is rounded into the Integer, so on a 320-high screen
    ' (320-53)/2 = 133.5 becomes 134.
    Y = (Screen.PrimaryScreen.Bounds.Height - WaitForm.Height) / 2
    X = (Screen.PrimaryScreen.Bounds.Width - WaitForm.Width) / 2
    WaitForm.Location = New Point(X, Y)

    If Directory.Exists(dataPath) = False Then Directory.CreateDirectory(dataPath)
    LoadSetting()
    ' The phonebook is loaded after the settings and written back at exit, below.
    globalData.PhonebookEntry = Phonebook.LoadData(pbDataPath)
    pc.ServiceCenterNumber = globalData.ServiceCenter
    Application.Run(SendSMSForm)
    ' Application.Run returns only when the send window closes, so the line is closed and
    ' monitoring stopped before the data is saved.
    lt.Close()
    lt.StopMonitor()
    Phonebook.SaveData(pbDataPath, globalData.PhonebookEntry)
    SaveSetting()
End Sub

''' <summary>
''' Raised on LineTerminal's monitor thread for a received message or a status report: it goes to
''' the history, and the main window shows it on the UI thread.
''' </summary>
Private Sub pc_NewIncomingMsg(ByVal ID As Integer, ByVal number As String, ByVal time As Date, ByVal IsStatusReport As Boolean, ByVal Content As String) Handles pc.NewIncomingMsg
    Global.PocketSMS.globalDatas.WriteHistory(PhoneController.AT_SMSStatus.REC_READ, number, time, Content)
    ' The reply fields are set first because RefreshReplyInfo reads them once it runs on the UI
    ' thread.
    SendSMSForm.ReplyNumber = number
    SendSMSForm.ReplyContent = Content
    SendSMSForm.Invoke(New EventHandler(AddressOf SendSMSForm.RefreshReplyInfo))
End Sub

''' <summary>
''' Returns False when the file is missing, leaving the settings at their defaults.
''' </summary>
Public Function LoadSetting() As Boolean
    If File.Exists(setupFile) = False Then Return False
    Dim reader As StreamReader
    Try
        reader = New StreamReader(setupFile)
        With globalData
            .Port = reader.ReadLine
            ' The baud rate is stored as its number, so a non-numeric line throws here; fields
            ' read before it keep their new values.
            .Baudrate = CType(reader.ReadLine, OpenNETCF.IO.Serial.BaudRates)
            .ModelID = reader.ReadLine
            .IMSI = reader.ReadLine
            .ServiceCenter = reader.ReadLine
            .OwnNumber = reader.ReadLine
        End With
        reader.Close()
        pc.ServiceCenterNumber = globalData.ServiceCenter
        Return True
    Catch ex As Exception
        ' Closed here too, or the open file would stop SaveSetting from writing it.
        If reader IsNot Nothing Then reader.Close()
        Return False
    End Try
End Function

Public Function SaveSetting() As Boolean
    Dim writer As StreamWriter
    Try
        ' False overwrites the file instead of appending, so it always holds exactly the current
        ' six lines.
        writer = New StreamWriter(setupFile, False)
        With globalData
            writer.WriteLine(.Port)
            ' Written as an integer so LoadSetting can convert it back to the enum.
            writer.WriteLine(CType(.Baudrate, Integer))
            writer.WriteLine(.ModelID)
            writer.WriteLine(.IMSI)
            writer.WriteLine(.ServiceCenter)
            writer.WriteLine(.OwnNumber)
        End With
        writer.Close()
    Catch ex As Exception
        Return False
    End Try
    Return True
End Function

End Module
