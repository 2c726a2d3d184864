' Stand-in for the CRM's lookups, not the CRM itself: criteria evaluated over the records of the
' data file, over all records (Replace) or within a given lookup (Narrow).
Imports Act.Framework.MutableEntities
Imports Act.Framework.Contacts
Imports Act.Framework.Companies
Imports Act.Framework.Groups

Namespace Act.Framework.Lookups
    Public Enum LogicalOperator
        None
        [And]
        [Or]
    End Enum
    Public Enum OperatorEnum
        EqualTo
        Contains
        IsBlank
    End Enum
    Public Enum ValueEnum
        FieldReference
    End Enum

    Public Class CriteriaColumn
        Public ReadOnly Property Name As String
        Friend Sub New(ByVal Name As String)
            Me.Name = Name
        End Sub
    End Class

    Public Class Criteria
        ' Joins this criterion to the next one; None ends the list.
        Public Property LogicalOperator As LogicalOperator
        Public ReadOnly Property Column As CriteriaColumn
        Public ReadOnly Property [Operator] As OperatorEnum
        Public ReadOnly Property Value As Object
        Public Sub New(ByVal LogicalOperator As LogicalOperator, ByVal OpenParen As Integer, ByVal CloseParen As Integer, ByVal Column As CriteriaColumn, ByVal [Operator] As OperatorEnum, ByVal Value As Object)
            ' Parentheses are not evaluated: the plug-in opens and closes none.
            Me.LogicalOperator = LogicalOperator
            Me.Column = Column
            Me.Operator = [Operator]
            Me.Value = Value
        End Sub
        Private Function Matches(ByVal Record As MutableEntity) As Boolean
            Dim Text As String = If(CStr(Record.Fields.Item(Column.Name, True)), "")
            Select Case [Operator]
                Case OperatorEnum.IsBlank : Return Text.Trim() = ""
                Case OperatorEnum.Contains : Return Text.IndexOf(CStr(Value), StringComparison.OrdinalIgnoreCase) >= 0
                Case Else : Return String.Equals(Text, CStr(Value), StringComparison.OrdinalIgnoreCase)
            End Select
        End Function
        ' The criteria joined left to right.
        Friend Shared Function Find(Of T As MutableEntity)(ByVal Crit() As Criteria, ByVal Records As IEnumerable(Of T)) As List(Of T)
            Return Records.Where(Function(Record)
                                     Dim Result As Boolean = Crit(0).Matches(Record)
                                     For i As Integer = 1 To Crit.Length - 1
                                         Select Case Crit(i - 1).LogicalOperator
                                             Case LogicalOperator.And : Result = Result And Crit(i).Matches(Record)
                                             Case LogicalOperator.Or : Result = Result Or Crit(i).Matches(Record)
                                             Case Else : Exit For
                                         End Select
                                     Next
                                     Return Result
                                 End Function).ToList()
        End Function
    End Class

    Public Class EntityLookup(Of T As MutableEntity)
        Friend ReadOnly Records As List(Of T)
        Friend Sub New(ByVal Records As IEnumerable(Of T))
            Me.Records = Records.ToList()
        End Sub
    End Class
    Public Class ContactLookup
        Inherits EntityLookup(Of Contact)
        Friend Sub New(ByVal Records As IEnumerable(Of Contact))
            MyBase.New(Records)
        End Sub
    End Class
    Public Class CompanyLookup
        Inherits EntityLookup(Of Company)
        Friend Sub New(ByVal Records As IEnumerable(Of Company))
            MyBase.New(Records)
        End Sub
    End Class
    Public Class GroupLookup
        Inherits EntityLookup(Of Group)
        Friend Sub New(ByVal Records As IEnumerable(Of Group))
            MyBase.New(Records)
        End Sub
        Public Function GetGroups(ByVal SortCriteria As Object) As GroupList
            Return New GroupList(Records)
        End Function
    End Class

    Public Class LookupManager
        Private ReadOnly Framework As ActFramework
        Friend Sub New(ByVal Framework As ActFramework)
            Me.Framework = Framework
        End Sub
        Public Function GetCriteriaColumn(ByVal Name As String, ByVal RealName As Boolean) As CriteriaColumn
            Return New CriteriaColumn(Name)
        End Function
        ' The two flags mean nothing to the stand-in's records.
        Public Function LookupContactsReplace(ByVal Crit() As Criteria, ByVal Flag1 As Boolean, ByVal Flag2 As Boolean) As ContactLookup
            Return New ContactLookup(Criteria.Find(Crit, Framework.Contacts.Records))
        End Function
        Public Function LookupContactsNarrow(ByVal Crit() As Criteria, ByVal Lookup As ContactLookup) As ContactLookup
            Return New ContactLookup(Criteria.Find(Crit, Lookup.Records))
        End Function
        Public Function LookupCompaniesReplace(ByVal Crit() As Criteria) As CompanyLookup
            Return New CompanyLookup(Criteria.Find(Crit, Framework.Companies.Records))
        End Function
        Public Function LookupCompaniesNarrow(ByVal Crit() As Criteria, ByVal Lookup As CompanyLookup) As CompanyLookup
            Return New CompanyLookup(Criteria.Find(Crit, Lookup.Records))
        End Function
        Public Function LookupGroupsReplace(ByVal Crit() As Criteria) As GroupLookup
            Return New GroupLookup(Criteria.Find(Crit, Framework.Groups.Records))
        End Function
        Public Function LookupGroupsNarrow(ByVal Crit() As Criteria, ByVal Lookup As GroupLookup) As GroupLookup
            Return New GroupLookup(Criteria.Find(Crit, Lookup.Records))
        End Function
    End Class
End Namespace
