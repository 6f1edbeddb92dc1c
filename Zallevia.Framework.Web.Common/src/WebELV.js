// Client script of the web list (WebEntityListView), written for this project: its pager, the delete callback and the
// toolbar's buttons. The page supplies displayEntityRecord(entityName, id) (id -1: a new record) and displayReportWizard(key).

// Pager: the page number goes into the pager's text box, whose value the control reads on the postback.
function _elvPageCount(txt) { var m = /of (\d+)/.exec(txt.title || ''); return m ? parseInt(m[1], 10) : 1; }
function _elvGoToPage(txt, page) {
  if (txt.disabled) return;
  txt.value = Math.max(1, Math.min(page, _elvPageCount(txt)));
  txt.form.submit();
}
function setGridPage(gridId, page, txt) { _elvGoToPage(txt, page); }
function moveGridPage(gridId, step, txt) { _elvGoToPage(txt, (parseInt(txt.value, 10) || 1) + step); }
function goToLastGridPage(gridId, txt) { _elvGoToPage(txt, _elvPageCount(txt)); }
function gridPageToTextBox(gridId, txt) { if (txt.value != txt.defaultValue) _elvGoToPage(txt, parseInt(txt.value, 10) || 1); }

// Delete: the selected rows' keys go to the server as "DELETE|entity|id|id..."; it answers "ids!!message" lines
// (ids 0 when nothing was deleted), and the deleted rows leave the grid.
function _ELVDoDeleteRecord(gridId, entityName) {
  var rows = document.querySelectorAll('#' + gridId + ' tbody tr.sel'), ids = [];
  for (var i = 0; i < rows.length; i++) ids.push(rows[i].getAttribute('data-key'));
  if (!ids.length) { alert('Select the records to delete.'); return; }
  if (confirm('Delete ' + ids.length + ' record(s)?')) _DeleteCallback('DELETE|' + entityName + '|' + ids.join('|'), gridId);
}
function _DeleteCallbackResult(result, gridId) {
  var lines = result.split(/\r?\n/), text = [];
  for (var i = 0; i < lines.length; i++) {
    var part = lines[i].split('!!'), ids = part[0] == '0' ? [] : part[0].split(',');
    text.push(part[1]);
    for (var j = 0; j < ids.length; j++) {
      var row = document.querySelector('#' + gridId + ' tr[data-key="' + ids[j] + '"]');
      if (row) row.parentNode.removeChild(row);
    }
  }
  alert(text.join('\n'));
}
function _DeleteCallbackError(message) { alert(message); }

// Toolbar buttons: the toolbar carries entityName and reportWizardKey, the view's area the grid's ID.
function _elvGridId(button) { return button.parentNode.parentNode.querySelector('[gridId]').getAttribute('gridId'); }
function _ELVDoNewRecord(button) { displayEntityRecord(button.parentNode.getAttribute('entityName'), -1); }
function _ELVDisplayFindItems(button) { zalleviaFind(_elvGridId(button)); }
function _ELVDoReportWizard(button) { displayReportWizard(decodeURIComponent(button.parentNode.getAttribute('reportWizardKey'))); }
function _refreshELVView(button) { __doPostBack(button.getAttribute('data-uniqueid'), ''); }
function _refreshPromptedELVView(button) { _refreshELVView(button); }

// The grid's keys: Delete deletes the selected rows.
function KeyDown(gridId, e) {
  var button = document.getElementById(gridId).parentNode.parentNode.querySelector('[data-uniqueid$="$Delete"]');
  if (e.keyCode == 46 && button && !button.disabled) button.click();
}
