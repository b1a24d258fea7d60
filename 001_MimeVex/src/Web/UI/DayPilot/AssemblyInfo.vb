' The menu's client scripts, served through WebResource.axd (DayPilotMenu.GetResourceUrl).
<Assembly: System.Web.UI.WebResource("MimeVex.Web.UI.Resource.DayPilot.Menu.js", "text/javascript")>
<Assembly: System.Web.UI.WebResource("MimeVex.Web.UI.Resource.DayPilot.Common.js", "text/javascript")>
' The tests reach the Friend argument constructors, JsonData and BoolParser.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("MimeVex.Tests")>
