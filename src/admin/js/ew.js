// Client script of the admin pages: page and form objects, field checks, phrases, sorting and
// row highlighting.

// Page/form object: Validate checks the fields, Form_CustomValidate is the custom hook
function ew_Form(id) {
	this.ID = id;
	this.ValidateRequired = true;
	this.PreSaveFunc = null;
	this.Validate = function(fobj) { return true; };
	this.Form_CustomValidate = function(fobj) { return true; };
	this.ValidateForm = function(fobj) {
		return !this.ValidateRequired || this.Validate(fobj) && this.Form_CustomValidate(fobj);
	};
}

function ew_Page(id) {
	ew_Form.call(this, id);
}

function ew_FormObj(id, pageId) {
	ew_Form.call(this, id);
	this.PageID = pageId;
}

// Phrases, filled by the master page from the language file
var ewLanguage = {
	Phrases: {},
	Phrase: function(id) { return this.Phrases[id] || id; }
};

// Show the error, focus the element, and stop the submit
function ew_OnError(form, elm, msg) {
	alert(msg);
	if (elm.focus) elm.focus();
	return false;
}

// Whether a text box or select has a value, or a check box or radio button (or a group of them) is checked
function ew_HasValue(elm) {
	if (elm.type == "checkbox" || elm.type == "radio")
		return elm.checked;
	if (elm.length && !elm.options) {
		for (var i = 0; i < elm.length; i++)
			if (ew_HasValue(elm[i])) return true;
		return false;
	}
	return elm.value.replace(/^\s+|\s+$/g, "") != "";
}

// Empty passes; otherwise a whole number
function ew_CheckInteger(value) {
	return value == "" || /^\s*[+-]?\d+\s*$/.test(value);
}

// Sort by a column header: go to its URL
function ew_Sort(e, url, type) {
	window.location = url;
}

// Row highlight and selection, with the classes the table names in data-rowhighlightclass and data-rowselectclass
function ew_RowClass(row, kind, on) {
	var css = row.parentNode.parentNode.getAttribute("data-row" + kind + "class");
	if (css) row.classList.toggle(css, on);
}

function ew_MouseOver(e, row) { ew_RowClass(row, "highlight", true); }

function ew_MouseOut(e, row) { ew_RowClass(row, "highlight", false); }

function ew_Click(e, row) { ew_RowClass(row, "select"); }

// E-mail export: post the list form with exporttype=email
function ew_EmailDialogShow(o) {
	o.f.insertAdjacentHTML("beforeend", '<input type="hidden" name="exporttype" value="email" />');
	o.f.submit();
}

function ew_GetForm(id) {
	return document.getElementById(id);
}
