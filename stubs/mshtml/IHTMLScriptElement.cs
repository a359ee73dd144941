// Stand-in for the Microsoft.mshtml COM interop assembly (Internet Explorer's document object
// model), which can't be had here. CancelaNET's SAT portal classes (005 CLS_SatWebBase,
// CLS_SATCFDI, CLS_SATCancelados; 012 SatLoginForm) cast a WebBrowser HtmlElement.DomElement to
// IHTMLScriptElement to set a script's text. Mono's WebBrowser has no engine here, so no DOM
// object ever implements it; the interface only lets that code compile.
namespace mshtml
{
    public interface IHTMLScriptElement
    {
        string text { get; set; }
        string type { get; set; }
    }
}
