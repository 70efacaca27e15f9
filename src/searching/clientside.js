// The client-side functions that the search page's markup and code-behind call.
function ShowSearchLoadingAnimation() { document.getElementById('SearchLoadingImage').parentNode.style.display = 'block'; }

function HideLoadingAnimation() { document.getElementById('SearchLoadingImage').parentNode.style.display = 'none'; }

// Enter in the search box runs the search, as the Search button does, instead of submitting the form.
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
