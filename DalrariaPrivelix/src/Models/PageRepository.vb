' Wraps one PrivelixContext to query and change Page rows. All and AllIncluding return deferred
' queries. InsertOrUpdate and Delete only stage changes on the context, and nothing reaches the
' database until Save is called. Dispose releases the context.
Imports System.Data.Entity
Imports System.Linq.Expressions

Namespace Models
    Public Class PageRepository
        Implements IPageRepository

        Private context As PrivelixContext = New PrivelixContext()

        Public ReadOnly Property All() As IQueryable(Of Page) Implements IPageRepository.All
            Get
                Return context.Pages
            End Get
        End Property

        Public Function AllIncluding(
            ByVal ParamArray includeProperties As Expression(Of Func(Of Page, Object))()) _
            As IQueryable(Of Page) Implements IPageRepository.AllIncluding

            ' With no expressions this is the same query as All. Each expression adds an
            ' eager-load Include.
            Dim query As IQueryable(Of Page) = context.Pages
            For Each includeProperty As Expression(Of Func(Of Page, Object)) In includeProperties
                query = query.Include(includeProperty)
            Next
            Return query
        End Function

        Public Function Find(ByVal id As Guid) As Page Implements IPageRepository.Find
            Return context.Pages.Find(id)
        End Function

        Public Sub InsertOrUpdate(ByVal page As Page) Implements IPageRepository.InsertOrUpdate
            ' An empty Guid marks a page that has never been saved. It gets a fresh key here
            ' rather than from the database.
            If page.Id = New Guid Then
                ' New entity
                page.Id = Guid.NewGuid
                context.Pages.Add(page)
            Else
                ' Existing entity
                context.Entry(page).State = EntityState.Modified
            End If
        End Sub

        Public Sub Delete(ByVal id As Guid) Implements IPageRepository.Delete
            Dim page As Page = context.Pages.Find(id)
            context.Pages.Remove(page)
        End Sub

        Public Sub Save() Implements IPageRepository.Save
            ' Commits every staged insert, update and delete in one call.
            context.SaveChanges()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            context.Dispose()
        End Sub
    End Class
End Namespace
