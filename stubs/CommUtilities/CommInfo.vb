' Replacement for the Zenvitor.CommUtilities library (not served): the program's window, app, URL
' and product information; the products come from products.xml, a small catalog shipped with it.
' The VIP verification that ActivateType asks for is the maker's sign-in service, which is not
' rebuilt: nothing here verifies anything, and no paid status is ever reported.
Public Enum enumAppActivateType
    VIPVerify
End Enum

Public Class CommProduct

    Public Enum enumProductID
        LightMV = 341
    End Enum

    Public Class CommProductInfo
        Public Property ID As enumProductID
        Public Property LocalizedName As String
        Public Property ProductUrl As String
        Public Property StoreUrl As String
        Public Property ForumUrl As String
        Public Property FAQUrl As String
        Public Property SupportUrl As String
    End Class

    ''' <summary>
    ''' The catalog, read once: the program asks for its product info many times.
    ''' </summary>
    Private Shared ReadOnly m_catalog As New Lazy(Of XDocument)(Function() XDocument.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "products.xml")))

    ''' <summary>
    ''' The product of that id in the catalog, named in the language when the catalog has that name.
    ''' </summary>
    Public Shared Function GetProductInfo(id As enumProductID, language As String, appType As String) As CommProductInfo
        Dim product = m_catalog.Value.Root.Elements("product").First(Function(p) CInt(p.@id) = id)
        Dim names = product.Elements("name")
        Return New CommProductInfo With {
            .ID = id,
            .LocalizedName = If(names.FirstOrDefault(Function(n) n.@lang = language), names.First()).Value,
            .ProductUrl = product.@ProductUrl,
            .StoreUrl = product.@StoreUrl,
            .ForumUrl = product.@ForumUrl,
            .FAQUrl = product.@FAQUrl,
            .SupportUrl = product.@SupportUrl
        }
    End Function
End Class

Public Class CommWindowInfo
    Public Property Handle As IntPtr
    Public Property Icon As Icon
End Class

Public Class CommAppInfo
    Public Property AppID As CommProduct.enumProductID
    Public Property AppType As String
    Public Property Version As String
    Public Property Language As String
    Public Property ActivateType As enumAppActivateType
    Public Property UpdateVIPStatusInside As Boolean

    ''' <summary>
    ''' The product's name in the app's language.
    ''' </summary>
    Public ReadOnly Property LocalizedName As String
        Get
            Return CommProduct.GetProductInfo(AppID, Language, AppType).LocalizedName
        End Get
    End Property

    Public Function ToDictionary() As Dictionary(Of String, Object)
        Return New Dictionary(Of String, Object) From {
            {"app_id", CInt(AppID)}, {"app_type", AppType}, {"version", Version},
            {"language", Language}, {"localized_name", LocalizedName}
        }
    End Function
End Class

Public Class CommUrlInfo
    Public Property Home As String
    Public Property Order As String
    Public Property Renew As String
    Public Property Forum As String
    Public Property FAQ As String
    Public Property Support As String

    ''' <summary>
    ''' With includeEmpty False, the URLs that are not set are left out.
    ''' </summary>
    Public Function ToDictionary(includeEmpty As Boolean) As Dictionary(Of String, String)
        Dim all As New Dictionary(Of String, String) From {
            {"home", Home}, {"order", Order}, {"renew", Renew}, {"forum", Forum}, {"faq", FAQ}, {"support", Support}
        }
        Return all.Where(Function(p) includeEmpty OrElse Not String.IsNullOrEmpty(p.Value)).ToDictionary(Function(p) p.Key, Function(p) p.Value)
    End Function
End Class

Public Class CommInfo
    Public Shared Property AppInfo As CommAppInfo
    Public Shared Property UrlInfo As CommUrlInfo
    Private Shared m_window As CommWindowInfo

    Public Shared Sub Init(windowInfo As CommWindowInfo, appInfo As CommAppInfo, urlInfo As CommUrlInfo)
        m_window = windowInfo
        CommInfo.AppInfo = appInfo
        CommInfo.UrlInfo = urlInfo
        Lang.CurrentLanguageName = appInfo.Language
    End Sub

    ''' <summary>
    ''' The program's window, which owns this library's message boxes.
    ''' </summary>
    Friend Shared ReadOnly Property Owner As IWin32Window
        Get
            Return If(m_window Is Nothing, Nothing, Control.FromHandle(m_window.Handle))
        End Get
    End Property

    ''' <summary>
    ''' Lets go of the program's window; the sign-in stand-in holds nothing else.
    ''' </summary>
    Public Shared Sub Dispose()
        m_window = Nothing
    End Sub
End Class
