' Holds one saved game's progress (area name, map position, counters, money and the names of
' defeated bosses) and reads and writes it as key=value text lines. An instance can only come from
' LoadData, which opens the file, parses each line straight into the private fields and closes the
' file. SaveData writes the same keys back, so the key names matched in LoadData must stay in step
' with the ones SaveData writes. Both directions use the encoding from Util.GetINIStreamEncoding.
Imports System
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Collections
Imports System.Drawing

Public NotInheritable Class GameInfo
#Region "Property"
    Private _areaName As String = ""
    Public Property AreaName() As String
        Get
            Return _areaName
        End Get
        Set(ByVal Value As String)
            _areaName = Value
        End Set
    End Property

    Private _location As Point = Point.Empty
    Public Property Location() As Point
        Get
            Return _location
        End Get
        Set(ByVal Value As Point)
            _location = Value
        End Set
    End Property

    Private _breakthrough As Integer = 0
    Public Property Breakthrough() As Integer
        Get
            Return _breakthrough
        End Get
        Set(ByVal Value As Integer)
            _breakthrough = Value
        End Set
    End Property

    Private _win As Integer = 0
    Public Property Win() As Integer
        Get
            Return _win
        End Get
        Set(ByVal Value As Integer)
            _win = Value
        End Set
    End Property

    Private _fight As Integer = 0
    Public Property Fight() As Integer
        Get
            Return _fight
        End Get
        Set(ByVal Value As Integer)
            _fight = Value
        End Set
    End Property

    Private _money As Integer = 0
    Public Property Money() As Integer
        Get
            Return _money
        End Get
        Set(ByVal Value As Integer)
            _money = Value
        End Set
    End Property

    ''' <summary>
    ''' Boss names in the order they were added. Duplicates are kept, and SaveData writes one
    ''' DefeatedBoss line per entry, so they survive a round trip.
    ''' </summary>
    Private _defeatedList As New ArrayList()

#End Region
#Region "Method"
    Public Sub AddDefeated(ByVal bossName As String)
        _defeatedList.Add(bossName)
    End Sub

    ''' <summary>
    ''' ArrayList.Contains compares the strings exactly, including case, so the name must match the
    ''' spelling that was added or loaded.
    ''' </summary>
    Public Function IsDefeated(ByVal bossName As String) As Boolean
        Return _defeatedList.Contains(bossName)
    End Function
#End Region

#Region "Create"
    ''' <summary>
    ''' Private, so LoadData is the only way to build an instance; any key missing from the file
    ''' leaves its field at the declared default.
    ''' </summary>
    Private Sub New()
        '建構子 Private 只能在類別 GameInfo.LoadData 中建立
    End Sub
#End Region
#Region "Serialization"
    Public Shared Function LoadData(ByVal filePath As String)
        ' FileMode.Open throws if the file is absent; the Finally closes the stream even when
        ' parsing throws.
        Dim theStream As FileStream = New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read)
        Try
            Return LoadData(theStream)
        Finally
            theStream.Close()
        End Try
    End Function
    Private Shared Function LoadData(ByVal theStream As Stream)
        Dim data As New GameInfo()
        Dim theReader As StreamReader = New StreamReader(theStream, Util.GetINIStreamEncoding())
        Try
            Dim theLine As String = theReader.ReadLine()
            While theLine IsNot Nothing

                theLine = theLine.Trim()
                If theLine.StartsWith("#") = True Then
                    '是註解就不處理
                Else
                    ' Both groups need at least one character, so a line with nothing on one side
                    ' of the '=' is skipped. The first group is greedy, so "Money=5=6" gives the
                    ' key "Money=5", which matches no case and is ignored.
                    Dim theMatch As Match = Regex.Match(theLine, "(.+)=(.+)")
                    If theMatch.Success = True Then
                        Dim theKey As String = theMatch.Groups(1).Value.Trim()
                        Dim theValue As String = theMatch.Groups(2).Value.Trim()
                        With data
                            ' Keys match case-insensitively, unknown keys are ignored, and a
                            ' repeated scalar key keeps the last value read. Integer.Parse throws
                            ' on a non-numeric value.
                            Select Case theKey.ToUpper()
                                Case "AREANAME" : ._areaName = theValue
                                ' Each coordinate rebuilds the Point and keeps the other one, so
                                ' LocationX and LocationY may come in either order.
                                Case "LOCATIONX" : ._location = New Point(Integer.Parse(theValue), ._location.Y)
                                Case "LOCATIONY" : ._location = New Point(._location.X, Integer.Parse(theValue))
                                Case "BREAKTHROUGH" : ._breakthrough = Integer.Parse(theValue)
                                Case "WIN" : ._win = Integer.Parse(theValue)
                                Case "FIGHT" : ._fight = Integer.Parse(theValue)
                                Case "MONEY" : ._money = Integer.Parse(theValue)
                                Case "DEFEATEDBOSS" : ._defeatedList.Add(theValue)
                            End Select
                        End With
                    End If
                End If
                theLine = theReader.ReadLine()
            End While
            Return data
        Finally
            theReader.Close()
        End Try
    End Function

    Public Sub SaveData(ByVal filePath As String)
        ' FileMode.Create replaces any existing file, so every save overwrites the previous one.
        Dim theStream As FileStream = New FileStream(filePath, FileMode.Create, FileAccess.Write, FileShare.None)
        Try
            SaveData(theStream)
        Finally
            theStream.Close()
        End Try
    End Sub
    Private Sub SaveData(ByVal theStream As Stream)
        '把目前的資料寫到theStream中
        Dim theWriter As StreamWriter = New StreamWriter(theStream, Util.GetINIStreamEncoding())
        Try
            theWriter.WriteLine(String.Format("AreaName={0}", _areaName))
            theWriter.WriteLine(String.Format("LocationX={0}", _location.X))
            theWriter.WriteLine(String.Format("LocationY={0}", _location.Y))
            theWriter.WriteLine(String.Format("Breakthrough={0}", _breakthrough))
            theWriter.WriteLine(String.Format("Win={0}", _win))
            theWriter.WriteLine(String.Format("Fight={0}", _fight))
            theWriter.WriteLine(String.Format("Money={0}", _money))
            Dim theBoss As String
            For Each theBoss In _defeatedList
                theWriter.WriteLine(String.Format("DefeatedBoss={0}", theBoss))
            Next
        Finally
            theWriter.Close()
        End Try
    End Sub
#End Region

End Class
