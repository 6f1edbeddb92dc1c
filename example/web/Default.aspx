<%@ Page Inherits="Zallevia.Example.Web.DefaultPage" %>
<%@ Register TagPrefix="zallevia" Namespace="Zallevia.Framework.Web.Common" Assembly="ZalleviaFrameworkWebCommon" %>
<%-- FORM and id as written: with MONO_DISABLE_MANAGED_COLLATION (scripts/test.sh, scripts/web.sh) Mono's page parser
     matches tag and attribute names case-sensitively. --%>
<!DOCTYPE html>
<html>
<head>
  <title>Zallevia web list</title>
  <script type="text/javascript">
    // What the list hands to its page: a record to open (-1: a new one) and the report wizard's key.
    function displayEntityRecord(entityName, id) {
      document.getElementById('host').textContent = id < 0 ? 'New ' + entityName + ' record' : 'Open ' + entityName + ' record ' + id;
    }
    function displayReportWizard(key) { document.getElementById('host').textContent = 'Report wizard for ' + key; }
  </script>
</head>
<body style="font-family: sans-serif">
  <FORM id="Form" runat="server">
    <p><a href="Default.aspx">Contacts</a> | <a href="Default.aspx?view=21">Contacts in a city</a> | <a href="Default.aspx?sql=1">SQL statement</a></p>
    <p id="host"></p>
    <zallevia:WebEntityListView id="List" runat="server" />
  </FORM>
</body>
</html>
