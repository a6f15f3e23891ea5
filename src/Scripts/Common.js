// The messages and window calls that the pages' registered scripts use.
function ShowSuccess() { alert('Saved successfully'); }
function ShowError(title, message) { alert(title + ': ' + message); }
function CloseWindow() { window.close(); }
