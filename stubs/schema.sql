-- Stand-in company database: the system tables, with only the columns that the code reads or the stand-in writes.
CREATE TABLE CUFD (TableID TEXT, FieldID INTEGER, AliasID TEXT, Descr TEXT, TypeID INTEGER, EditType INTEGER, Dflt TEXT, Mandatory INTEGER, RTable TEXT, RelUDO TEXT, PRIMARY KEY (TableID, FieldID), UNIQUE (TableID, AliasID));
CREATE TABLE UFD1 (TableID TEXT, FieldID INTEGER, IndexID INTEGER, FldValue TEXT, Descr TEXT);
CREATE TABLE OUTB (TableName TEXT PRIMARY KEY, Descr TEXT, ObjectType INTEGER);
CREATE TABLE OUQR (IntrnalKey INTEGER PRIMARY KEY, QCategory INTEGER, QName TEXT, QString TEXT, UNIQUE (QCategory, QName));
CREATE TABLE OQCN (CategoryId INTEGER PRIMARY KEY, CatName TEXT UNIQUE, PermMask TEXT);
CREATE TABLE CSHS (IndexID INTEGER PRIMARY KEY, FormID TEXT, ItemID TEXT, ColID TEXT, Action INTEGER, QueryId INTEGER, Refresh INTEGER, ByField INTEGER, FieldID TEXT, FrceRfrsh INTEGER, UNIQUE (FormID, ItemID, ColID));
CREATE TABLE RDOC (DocCode TEXT PRIMARY KEY, DocName TEXT, QString TEXT);
CREATE TABLE OACT (AcctCode TEXT PRIMARY KEY, AcctName TEXT, FormatCode TEXT, Segment_0 TEXT, Segment_1 TEXT, Segment_2 TEXT, Segment_3 TEXT, Segment_4 TEXT, Segment_5 TEXT, Segment_6 TEXT, Segment_7 TEXT, Segment_8 TEXT, Segment_9 TEXT);
CREATE TABLE ODSC (AbsEntry INTEGER PRIMARY KEY, BankCode TEXT);
CREATE TABLE OINV (DocEntry INTEGER PRIMARY KEY, DocNum INTEGER, DocSubType TEXT, IsIns TEXT);
CREATE TABLE ORIN (DocEntry INTEGER PRIMARY KEY, DocNum INTEGER);
CREATE TABLE OQUT (DocEntry INTEGER PRIMARY KEY, DocNum INTEGER);
CREATE TABLE ODRF (DocEntry INTEGER PRIMARY KEY, DocNum INTEGER, ObjType TEXT);
-- The stand-in's own tables: item texts and alerts.
CREATE TABLE DynamicStrings (FormID TEXT, ItemID TEXT, ColumnID TEXT, ItemString TEXT, IsBold INTEGER, IsItalics INTEGER, PRIMARY KEY (FormID, ItemID, ColumnID));
CREATE TABLE Alerts (Code INTEGER PRIMARY KEY, Name TEXT, QueryID INTEGER, Active INTEGER, Priority INTEGER, FrequencyInterval INTEGER, FrequencyType INTEGER);
CREATE TABLE AlertRecipients (AlertCode INTEGER, UserCode INTEGER, SendInternal INTEGER);
