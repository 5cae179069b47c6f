// Fills selCategory2 with the secondary categories of the primary category picked in selCategory1, for the parent
// type (the site's wsCheckCategories service), after its first option; then calls fnFilled, where one is given.
function FillSecondaryCategories(selCategory1, selCategory2, intParentTypeID, fnFilled) {
    var objRequest = new XMLHttpRequest();
    selCategory2.length = 1;
    objRequest.open('GET', 'wsCheckCategories.asmx/GetSecondaryCategories?intPrimaryCategoryID=' + selCategory1.value + '&intParentTypeID=' + intParentTypeID);
    objRequest.onload = function () {
        var aryTables = objRequest.responseXML.getElementsByTagName('Table');
        for (var i = 0; i < aryTables.length; i++)
            selCategory2.add(new Option(aryTables[i].getElementsByTagName('SecondaryCategory')[0].textContent, aryTables[i].getElementsByTagName('SecondaryCategoryID')[0].textContent));
        if (fnFilled) fnFilled();
    };
    objRequest.send();
}
