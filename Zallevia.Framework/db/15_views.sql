-- Saved views (their SQL, layout and formatting), their fields, sorts and sub-views; the user's
-- settings; and what entities offer to views: permissions, actions, plug-ins, base views, currencies.
-- Colours are HTML colour text; a NULL column takes the framework's default.
CREATE TABLE IF NOT EXISTS Views (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY,
  Name VARCHAR(100) NOT NULL, EntityID BIGINT NOT NULL, ViewSQL TEXT NOT NULL, UserID VARCHAR(100),
  IsEntityBaseView BOOLEAN, EntityBaseViewName VARCHAR(100), BaseView VARCHAR(100), BaseDatabase VARCHAR(64),
  IsCustomSQL BOOLEAN, SystemView BOOLEAN NOT NULL DEFAULT 0, ShowPreviewPane BOOLEAN, FormTemplateID BIGINT, RecordTemplateID BIGINT,
  PreviewPaneTemplateID BIGINT, PagingEnabled BOOLEAN, PagingSize INT, GroupingEnabled BOOLEAN,
  GroupingSubtotalPosition INT, GroupField VARCHAR(100), GroupFieldLocalString VARCHAR(100), GroupingCaption VARCHAR(100),
  RowHeight INT, TopRowID BIGINT, PrimarySortField VARCHAR(100), PrimarySortAsc BOOLEAN, CustomFormatting BOOLEAN,
  FieldLevelFormatting BOOLEAN, WrapCaption BOOLEAN, RowBackColor VARCHAR(20), AlternateRowBackColor VARCHAR(20),
  TextColor VARCHAR(20), FontName VARCHAR(60), FontSize DECIMAL(5,2), FontBold BOOLEAN, FontItalic BOOLEAN, FontUnderline BOOLEAN
);

-- TextAlignment, BorderStyle, FormatCategory and FormatNegativeNumType hold the framework's enum values.
-- ClickSQL runs when a cell of the field is clicked (@ID the record, @Again a repeated click).
CREATE TABLE IF NOT EXISTS ViewFields (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY,
  ViewID BIGINT NOT NULL, FieldName VARCHAR(100) NOT NULL, DisplayName VARCHAR(100), Entity VARCHAR(100),
  SQLDataType VARCHAR(30), Width INT, Sequence INT NOT NULL DEFAULT 0, Visible BOOLEAN, AllowResizing BOOLEAN, WrapText BOOLEAN,
  UseViewFormatting BOOLEAN, TextAlignment INT, TextColor VARCHAR(20), BackColor VARCHAR(20), BorderColor VARCHAR(20),
  FontName VARCHAR(60), FontSize DECIMAL(5,2), FontBold BOOLEAN, FontItalic BOOLEAN, FontUnderline BOOLEAN,
  BorderWidth INT, BorderStyle INT, FormatCategory INT, FormatDecimalPlaces INT, FormatNegativeNumType INT,
  FormatString VARCHAR(60), FormatUse1000Separator BOOLEAN, CustomFormat BOOLEAN, ShowHyperlinkInView BOOLEAN,
  AllowReadAccess BOOLEAN, AggregateFunction INT, ClickSQL VARCHAR(2000)
);

-- SortOrder: the web list (001) stores 0 for ascending and 1 for descending, the list view (003) Ascending or Descending;
-- a value whose number is 0 sorts ascending.
CREATE TABLE IF NOT EXISTS ViewSorts (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY,
  ViewID BIGINT NOT NULL, FieldName VARCHAR(100) NOT NULL, SortOrder VARCHAR(10) NOT NULL DEFAULT '0', Sequence INT NOT NULL DEFAULT 0
);
CREATE OR REPLACE VIEW vwViewSorts AS SELECT ViewID, FieldName, SortOrder, Sequence FROM ViewSorts;

-- A sub-view lists, under a row of its view, the records of another view or entity whose ChildLink
-- field equals the row's ParentLink field.
CREATE TABLE IF NOT EXISTS SubViews (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY,
  ViewID BIGINT NOT NULL, SubViewID BIGINT, EntityID BIGINT, EntityName VARCHAR(100), Name VARCHAR(100),
  Description VARCHAR(500), ParentLink VARCHAR(100), ChildLink VARCHAR(100), IsGenerated BOOLEAN,
  AllowEdit BOOLEAN, AllowDelete BOOLEAN, `SQL` TEXT, Sequence INT NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS UserValues (
  UserID BIGINT NOT NULL, ApplicationID BIGINT NOT NULL, ValueKey VARCHAR(400) NOT NULL, Value TEXT,
  PRIMARY KEY (UserID, ApplicationID, ValueKey)
);

-- A user's permissions on an entity; the row with UserID NULL holds every other user's. No row: all allowed.
CREATE TABLE IF NOT EXISTS EntityPermissions (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY,
  EntityID BIGINT NOT NULL, UserID BIGINT, AllowCreate BOOLEAN, AllowRead BOOLEAN, AllowEdit BOOLEAN,
  AllowDelete BOOLEAN, AllowMerge BOOLEAN, AllowObjectViewer BOOLEAN, AllowInPlaceEditing BOOLEAN
);

CREATE TABLE IF NOT EXISTS EntityActions (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY,
  EntityID BIGINT NOT NULL, Name VARCHAR(100) NOT NULL, NameCultureStringID BIGINT, Sequence INT NOT NULL DEFAULT 0,
  RunFromPromptedView BOOLEAN, RunFromTemporaryView BOOLEAN, ObjectName VARCHAR(255), AssemblyName VARCHAR(255),
  ClassName VARCHAR(255), Icon VARCHAR(255)
);

-- PlugInType: View (an IZalleviaViewExtension of the entity's list views).
CREATE TABLE IF NOT EXISTS EntityPlugIns (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY,
  EntityID BIGINT NOT NULL, PlugInType VARCHAR(30) NOT NULL, ObjectName VARCHAR(255), AssemblyName VARCHAR(255) NOT NULL,
  ClassName VARCHAR(255) NOT NULL
);

CREATE TABLE IF NOT EXISTS EntityBaseViews (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY, EntityID BIGINT NOT NULL, Name VARCHAR(100) NOT NULL, BaseView VARCHAR(100) NOT NULL
);

CREATE TABLE IF NOT EXISTS EntityBaseViewFields (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY, EntityBaseViewID BIGINT NOT NULL, FieldName VARCHAR(100) NOT NULL,
  EntityField VARCHAR(100) NOT NULL
);

CREATE TABLE IF NOT EXISTS CurrencyTypes (
  ID INT PRIMARY KEY, Name VARCHAR(60) NOT NULL, FormatString VARCHAR(60) NOT NULL,
  DigitsAfterDecimal INT NOT NULL DEFAULT 2, IsFunctional BOOLEAN NOT NULL DEFAULT 0
);

INSERT IGNORE INTO Entities (Name, DisplayName, BaseTable) VALUES ('Views', 'Views', 'Views'),
  ('ViewFields', 'View fields', 'ViewFields'), ('ViewSorts', 'View sorts', 'ViewSorts');
-- The fields of the Views entity and of its sub-types, through which the lists store sorts and widths.
SET @views = (SELECT ID FROM Entities WHERE Name = 'Views'), @fields = (SELECT ID FROM Entities WHERE Name = 'ViewFields'),
  @sorts = (SELECT ID FROM Entities WHERE Name = 'ViewSorts');
INSERT IGNORE INTO EntityFields (ID, EntityID, Name, SQLDataType, IsRequired, Sequence) VALUES
  (20, @views, 'Name', 'nvarchar', 1, 1), (21, @views, 'EntityID', 'bigint', 1, 2), (22, @views, 'ViewSQL', 'ntext', 1, 3),
  (33, @views, 'SystemView', 'bit', 0, 4), (34, @views, 'ShowPreviewPane', 'bit', 0, 5),
  (23, @fields, 'ViewID', 'bigint', 0, 1), (24, @fields, 'FieldName', 'nvarchar', 1, 2), (25, @fields, 'DisplayName', 'nvarchar', 0, 3),
  (26, @fields, 'SQLDataType', 'nvarchar', 0, 4), (27, @fields, 'Width', 'int', 0, 5), (28, @fields, 'Sequence', 'int', 0, 6),
  (29, @sorts, 'ViewID', 'bigint', 0, 1), (30, @sorts, 'FieldName', 'nvarchar', 1, 2), (31, @sorts, 'SortOrder', 'nvarchar', 0, 3),
  (32, @sorts, 'Sequence', 'int', 0, 4);
