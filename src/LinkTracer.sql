CREATE TABLE tblTreeViewLinks (RecordID INTEGER, ParentID INTEGER, DisplayName TEXT(255), ReportName TEXT(255), Status TEXT(255));
CREATE TABLE tblSummaryStatus (WorkbookName TEXT(255), InList BIT, LinksToOthers BIT, OthersLinkToIt BIT, NoAccess BIT, Missing BIT, Notes TEXT(255));
