// The client-side functions that the search page's markup and code-behind call.
function ShowSearchLoadingAnimation() { document.getElementById('SearchLoadingImage').parentNode.style.display = 'block'; }

function HideLoadingAnimation() { document.getElementById('SearchLoadingImage').parentNode.style.display = 'none'; }

function CaptureEnterKey(e) {
    if (e.keyCode == 13) {
        e.preventDefault();
        document.getElementById('SearchButton').click();
    }
}

function ClearAllTextBoxes(scope) {
    var boxes = document.getElementsByTagName('input');
    for (var i = 0; i < boxes.length; i++) if (boxes[i].type == 'text') boxes[i].value = '';
    return false;
}

function HideClearButton() { document.getElementById('ClearButton').style.display = 'none'; }

function displayPopupMessage(text) { alert(text); }

// Gives the row menu the row's PasswordID¿Title¿Description¿PasswordListID¿PasswordList and shows it at the mouse.
function OnRowContextMenu(row, e) {
    var menu = document.getElementById('RadMenu1');
    menu.getElementsByTagName('input')[0].value = ['PasswordID', 'Title', 'Description', 'PasswordListID', 'PasswordList']
        .map(function (key) { return row.getAttribute('data-' + key); }).join('\u00bf');
    menu.style.cssText += ';display:block;left:' + e.pageX + 'px;top:' + e.pageY + 'px';
    return false;
}

function openMyRadWindow(url, width, height) {
    document.body.insertAdjacentHTML('beforeend', '<iframe src="' + url + '" style="position:fixed;top:20px;left:20px;background:#fff;width:' + width + 'px;height:' + height + 'px"></iframe>');
}
