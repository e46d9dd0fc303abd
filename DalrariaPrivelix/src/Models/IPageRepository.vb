Imports System.Linq.Expressions

Namespace Models
    ''' <summary>
    ''' Stores and finds the pages; changes reach the database on Save.
    ''' </summary>
    Public Interface IPageRepository
        Inherits IDisposable

        ReadOnly Property All() As IQueryable(Of Page)
        Function AllIncluding(ByVal ParamArray includeProperties As Expression(Of Func(Of Page, Object))()) As IQueryable(Of Page)
        Function Find(ByVal id As Guid) As Page
        Sub InsertOrUpdate(ByVal page As Page)
        Sub Delete(ByVal id As Guid)
        Sub Save()
    End Interface
End Namespace
