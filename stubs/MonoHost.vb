' Stand-ins for what IIS's ASP.NET does and Mono's does not; registered before the application starts.
' - RouteNameFilter: views found on a case-sensitive file system.
' - UnvalidatedFormValueProviderFactory: on Mono the form values that MVC reads "unvalidated" for
'   [AllowHtml] properties are validated all the same; this reads them from the raw form that
'   ValidationUtility keeps, while every other value stays validated.
Imports System.Collections.Specialized
Imports System.Globalization
Imports Microsoft.Web.Infrastructure.DynamicValidationHelper

<Assembly: PreApplicationStartMethod(GetType(Dalraria.Privelix.MonoHost), "Start")>

Public Module MonoHost

    Public Sub Start()
        GlobalFilters.Filters.Add(New RouteNameFilter)
        Dim factories = ValueProviderFactories.Factories
        factories(factories.IndexOf(factories.OfType(Of FormValueProviderFactory).Single)) = New UnvalidatedFormValueProviderFactory
    End Sub

    Private Class UnvalidatedFormValueProviderFactory
        Inherits ValueProviderFactory

        Public Overrides Function GetValueProvider(ByVal controllerContext As ControllerContext) As IValueProvider
            Dim form As Func(Of NameValueCollection) = Nothing
            Dim queryString As Func(Of NameValueCollection) = Nothing
            ValidationUtility.GetUnvalidatedCollections(HttpContext.Current, form, queryString)
            Return New NameValueCollectionValueProvider(controllerContext.HttpContext.Request.Form, form(), CultureInfo.CurrentCulture)
        End Function
    End Class

End Module
