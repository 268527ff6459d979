Imports System.Data.OleDb

''' <summary>
''' A typed list of clsReading_Question rows filled from tblReading_Question. The Load methods add
''' to the items already present and never clear them first, so calling one twice gives duplicates.
''' </summary>
Public Class clsReading_QuestionCol
    Inherits CollectionBase


    Default Public Property Item(ByVal index As Integer) As clsReading_Question
        Get
            Return CType(List(index), clsReading_Question)
        End Get
        Set(ByVal Value As clsReading_Question)
            List(index) = Value
        End Set
    End Property

    ' Public methods 
    Public Function Add(ByVal value As clsReading_Question) As Integer
        Return (List.Add(value))
    End Function

    Public Function indexof(ByVal value As clsReading_Question) As Integer
        Return (List.IndexOf(value))
    End Function


    Public Sub Remove(ByVal value As clsReading_Question)
        List.Remove(value)
    End Sub


    Public Function Contains(ByVal Value As clsReading_Question) As Boolean
        Return (List.Contains(Value))
    End Function

    ' Validation on insert 
    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        ' This is an exact type match against a name resolved by Type.GetType. If the namespace or
        ' assembly changes so the name no longer resolves, every value is rejected. Subclasses are
        ' rejected too.
        If value.GetType IsNot Type.GetType("GarneTo.clsReading_Question") Then
            Throw New ArgumentException("Value must be of type clsReading_Question.", "value")
        End If
    End Sub


    ' Validation on remove 
    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        ' OnValidate has already checked the type by the time this runs.
        If value.GetType IsNot _
                Type.GetType("GarneTo.clsReading_Question") Then
            Throw New ArgumentException("Value must be of type clsReading_Question.", "value")
        End If
    End Sub

    ' Validation on set 
    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If newValue.GetType IsNot Type.GetType("GarneTo.clsReading_Question") Then
            Throw New ArgumentException("newValue must be of type clsReading_Question.", "newValue")
        End If
    End Sub

    ' Validation on validate 
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If value.GetType IsNot Type.GetType("GarneTo.clsReading_Question") Then
            Throw New ArgumentException("value must be of type clsReading_Question.")
        End If
    End Sub

    ' Private members 
    Private wpidReading As UInteger
    Private wpidQuestion As UInteger

    Private wpSelectCommand As String
    Private wpSelectByCommand As String
    Private wpSelectByQuestionList As String

    ' Public properties 
    Public WriteOnly Property idReading() As UInteger
        Set(ByVal Value As UInteger)
            wpidReading = Value
        End Set
    End Property

    Public WriteOnly Property idQuestion() As UInteger
        Set(ByVal Value As UInteger)
            wpidQuestion = Value
        End Set
    End Property

    ' Public methods 
    Public Sub New()
        ' Initialize internal members 
        wpSelectCommand = " SELECT idReading, " & _
        "        idQuestion " & _
        " FROM   tblReading_Question "

        wpSelectByCommand = " SELECT idReading, " & _
        "        idQuestion " & _
        " FROM   tblReading_Question " & _
        " WHERE  {0} "

        ' The inner join returns only links whose question exists in tblQuestion. DISTINCT returns
        ' each pair once.
        wpSelectByQuestionList = " SELECT DISTINCT " & _
        "         RQ.[idReading] " & _
        " ,       RQ.[idQuestion] " & _
        " FROM        tblReading_Question As RQ " & _
        " INNER JOIN  tblQuestion As Q " & _
        " ON       Q.[idQuestion] = RQ.[idQuestion] " & _
        " WHERE      {0} "

        wpidReading = 0
        wpidQuestion = 0


    End Sub

    ''' <summary>
    ''' Loads every link row with no filter.
    ''' </summary>
    Public Sub Load()
        Dim lcConnection As OleDbConnection = Nothing
        Dim lcCommand As OleDbCommand = Nothing
        Dim lcReader As OleDbDataReader = Nothing
        Dim lcItem As clsReading_Question
        Dim lcQuery As String = ""

        Try

            ' Prepare the query 
            lcQuery = wpSelectCommand

            ' Complete the query using the String.Format function 
            lcQuery = String.Format(lcQuery)

            ' Prepare the command to execute 

            lcConnection = New OleDbConnection(
         clsGeneral.ConnectionString)

            lcCommand = New OleDbCommand(lcQuery, lcConnection)

            ' Open connection. 
            lcConnection.Open()

            ' Execute query. 
            lcReader = lcCommand.ExecuteReader

            With lcReader
                ' The Read method of the OleDbDataReader moves 
                ' to the next record and returns True if the record was read successfully.
                Do While .Read
                    lcItem = New clsReading_Question

                    ' Load the properties of the item 
                    lcItem.Reading.Id = .Item("idReading")
                    lcItem.Question.Id = .Item("idQuestion")


                    ' Add the item to the collection 
                    Add(lcItem)
                    lcItem = Nothing
                Loop

            End With

            lcReader.Close()
            lcReader = Nothing
            lcCommand.Dispose()
            lcCommand = Nothing

            If lcConnection.State = ConnectionState.Open Then
                lcConnection.Close()
            End If
            lcConnection = Nothing

        Catch ex As Exception
            lcReader = Nothing
            lcCommand = Nothing

            If lcConnection IsNot Nothing AndAlso lcConnection.State = ConnectionState.Open Then
                lcConnection.Close()
            End If
            lcConnection = Nothing

            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The flags choose which of the idReading and idQuestion values set above are used. With both
    ''' False the filter is only " 1 = 1 " and every row is loaded.
    ''' </summary>
    Public Sub LoadBy(Optional ByVal prmIdReading As Boolean = False, Optional ByVal prmIdQuestion As Boolean = False)
        Dim lcConnection As OleDbConnection = Nothing
        Dim lcCommand As OleDbCommand = Nothing
        Dim lcReader As OleDbDataReader = Nothing
        Dim lcItem As clsReading_Question
        Dim lcQuery As String = ""
        Dim lcFilter As String = " 1 = 1 "

        Try

            If prmIdReading Then
                lcFilter = lcFilter & " AND idReading = " & CStr(wpidReading)
            End If

            If prmIdQuestion Then
                lcFilter = lcFilter & " AND idQuestion = " & CStr(wpidQuestion)
            End If

            ' Prepare the query 
            lcQuery = wpSelectByCommand

            ' Complete the query using the String.Format function 
            lcQuery = String.Format(lcQuery, lcFilter)

            ' Prepare the command to execute  
            lcConnection = New OleDbConnection(
         clsGeneral.ConnectionString)

            lcCommand = New OleDbCommand(lcQuery, lcConnection)
            lcCommand.CommandType = CommandType.Text

            ' Open connection. 
            lcConnection.Open()

            ' Execute query. 
            lcReader = lcCommand.ExecuteReader

            With lcReader
                Do While .Read
                    lcItem = New clsReading_Question

                    ' Load the properties of the item 
                    lcItem.Reading.Id = .Item("idReading")
                    lcItem.Question.Id = .Item("idQuestion")

                    Add(lcItem)
                    lcItem = Nothing
                Loop
            End With

            lcReader.Close()
            lcReader = Nothing
            lcCommand.Dispose()
            lcCommand = Nothing

            If lcConnection.State = ConnectionState.Open Then
                lcConnection.Close()
            End If
            lcConnection = Nothing

        Catch ex As Exception
            lcReader = Nothing
            lcCommand = Nothing

            If lcConnection IsNot Nothing AndAlso lcConnection.State = ConnectionState.Open Then
                lcConnection.Close()
            End If
            lcConnection = Nothing

            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds an In list from the items. For example, "3" and "7" give " RQ.[idQuestion] In (3, 7)".
    ''' Each item goes through CLng, so a non-numeric item throws, and only numbers reach the SQL.
    ''' </summary>
    Public Sub LoadByidQuestionList(prmidsQuestions As ArrayList)
        ' An empty list loads nothing, since an empty In list is not valid SQL.
        If prmidsQuestions.Count = 0 Then Exit Sub
        Dim lcQuery As String
        Dim lcCommand As OleDbCommand = Nothing
        Dim lcConnection As OleDbConnection = Nothing
        Dim lcReader As OleDbDataReader = Nothing
        Dim lcItem As clsReading_Question = Nothing
        Dim lcFilter As String = " RQ.[idQuestion] In ("
        Dim lcid As String

        lcQuery = ""

        Try

            For Each lcid In prmidsQuestions
                lcFilter = lcFilter & CLng(lcid).ToString & ", "
            Next

            ' After the loop the text ends in ", ". Trim drops the space and Remove drops the last
            ' comma.
            lcFilter = Trim(lcFilter).Remove(Len(Trim(lcFilter)) - 1)
            lcFilter = lcFilter & ")"


            ' Prepare the query 
            lcQuery = wpSelectByQuestionList

            ' Complete the query using the String.Format function 
            lcQuery = String.Format(lcQuery, lcFilter)


            lcConnection = New OleDbConnection(
           clsGeneral.ConnectionString)

            ' Prepare the command to execute 
            lcCommand = New OleDbCommand(lcQuery, lcConnection)


            ' Open connection. 
            lcConnection.Open()

            ' Execute query. 
            lcReader = lcCommand.ExecuteReader

            With lcReader
                ' The Read method of the OleDbDataReader moves 
                ' to the next record and returns True if the record was read successfully.
                Do While .Read
                    lcItem = New clsReading_Question

                    ' Load the properties of the item 
                    lcItem.Reading.Id = .Item("idReading")
                    lcItem.Question.Id = .Item("idQuestion")

                    ' Add the item to the collection 
                    Add(lcItem)
                    lcItem = Nothing
                Loop
            End With

            lcReader.Close()
            lcReader = Nothing
            lcCommand.Dispose()
            lcCommand = Nothing

            If lcConnection.State = ConnectionState.Open Then
                lcConnection.Close()
            End If
            lcConnection = Nothing


        Catch ex As Exception
            If lcReader IsNot Nothing Then lcReader.Close()
            lcReader = Nothing
            If lcCommand IsNot Nothing Then lcCommand.Dispose()
            lcCommand = Nothing

            ' lcConnection can still be Nothing here, because CLng can fail before the connection
            ' is created.
            If lcConnection IsNot Nothing AndAlso lcConnection.State = ConnectionState.Open Then
                lcConnection.Close()
            End If
            lcConnection = Nothing

            Throw New Exception(Me.GetType.ToString & ".LoadByidQuestionList: " & ex.Message, ex)
        End Try

    End Sub

End Class
