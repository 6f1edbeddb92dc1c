' The web list's client script and pager images, declared as web resources of this assembly.
<Assembly: WebResource("Zallevia.Framework.Web.Common.WebELV.js", "text/javascript")>
<Assembly: WebResource("Zallevia.Framework.Web.Common.first.gif", "image/gif")>
<Assembly: WebResource("Zallevia.Framework.Web.Common.prev.gif", "image/gif")>
<Assembly: WebResource("Zallevia.Framework.Web.Common.next.gif", "image/gif")>
<Assembly: WebResource("Zallevia.Framework.Web.Common.last.GIF", "image/gif")>
<Assembly: WebResource("Zallevia.Framework.Web.Common.ReportWizard.GIF", "image/gif")>
