' Stand-in for the company framework "Library" (see README): a data set that keeps the command
' that filled it and the relations to apply again when it is filled anew.
Imports System.Data.SqlClient

Namespace Library
    Public Class CustDataSet
        Inherits DataSet

        ''' <summary>
        ''' The command that filled the set; Nothing for a set built in code.
        ''' </summary>
        Public SqlCommand As SqlCommand

        Private moRelations As List(Of DataRelation)

        ''' <summary>
        ''' The relations to apply: those given, else the set's own.
        ''' </summary>
        Public Property MyDataRelationCollection() As List(Of DataRelation)
            Get
                If moRelations Is Nothing Then Return Me.Relations.Cast(Of DataRelation)().ToList()
                Return moRelations
            End Get
            Set(ByVal Value As List(Of DataRelation))
                moRelations = Value
            End Set
        End Property

        ''' <summary>
        ''' Makes each relation again between this set's tables of the same names and columns.
        ''' </summary>
        Public Sub ApplyRelation()
            For Each loRelation As DataRelation In MyDataRelationCollection
                If Me.Relations.Contains(loRelation.RelationName) OrElse Not Me.Tables.Contains(loRelation.ParentTable.TableName) _
                    OrElse Not Me.Tables.Contains(loRelation.ChildTable.TableName) Then Continue For
                Dim loParent As DataTable = Me.Tables(loRelation.ParentTable.TableName)
                Dim loChild As DataTable = Me.Tables(loRelation.ChildTable.TableName)
                Me.Relations.Add(New DataRelation(loRelation.RelationName, _
                    loRelation.ParentColumns.Select(Function(c) loParent.Columns(c.ColumnName)).ToArray(), _
                    loRelation.ChildColumns.Select(Function(c) loChild.Columns(c.ColumnName)).ToArray(), False))
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Field and value pairs that the program fills, read 1-based.
    ''' </summary>
    Public Class FindCriteria
        Private ReadOnly moCriteria As New List(Of Criterion)

        Public Sub Add(ByVal asFieldName As String, ByVal aoValue As Object)
            moCriteria.Add(New Criterion With {.FieldName = asFieldName, .Value = aoValue})
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return moCriteria.Count
            End Get
        End Property

        Public ReadOnly Property Criteria(ByVal aiIndex As Integer) As Criterion
            Get
                Return moCriteria(aiIndex - 1)
            End Get
        End Property
    End Class

    Public Class FilterCriteria
        Inherits FindCriteria
    End Class

    Public Class Criterion
        Public FieldName As String
        Public Value As Object
    End Class
End Namespace
