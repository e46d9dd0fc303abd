Imports System.Data.Entity

Namespace Models
    Public Class PrivelixContext
        Inherits DbContext

        Public Sub New()
            ' The connection string is looked up by the name DefaultConnection in the application
            ' configuration.
            MyBase.New("DefaultConnection")
        End Sub

        Public Property News As DbSet(Of NewsItem)
        Public Property Pages As DbSet(Of Page)
        Public Property Snippets As DbSet(Of Snippet)
        Public Property Thumbnails As DbSet(Of Thumbnail)

        Protected Overrides Sub OnModelCreating(ByVal modelBuilder As DbModelBuilder)
            ' "Image" is SQL Server's type for the thumbnails; other providers take their own blob
            ' type for byte arrays.
            If Not TypeOf Database.Connection Is SqlClient.SqlConnection Then
                modelBuilder.Conventions.Remove(Of ModelConfiguration.Conventions.ColumnAttributeConvention)()
            End If
        End Sub
    End Class
End Namespace
