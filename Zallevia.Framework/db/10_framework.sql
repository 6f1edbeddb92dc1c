-- The framework's own metadata: entities and their fields, the object repository and process flows.
-- BaseDatabase NULL means the database that the settings name.
CREATE TABLE IF NOT EXISTS Entities (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY,
  Name VARCHAR(100) NOT NULL UNIQUE, DisplayName VARCHAR(100),
  BaseTable VARCHAR(100) NOT NULL, BaseDatabase VARCHAR(64), FormTemplateID BIGINT,
  BaseView VARCHAR(100), IsSubType BOOLEAN NOT NULL DEFAULT 0, NameField VARCHAR(100), spAddToList VARCHAR(100),
  EnableMRU BOOLEAN NOT NULL DEFAULT 0, FieldLevelSecurity BOOLEAN NOT NULL DEFAULT 0, AllowInPlaceEditing BOOLEAN NOT NULL DEFAULT 1,
  EnableRecordsetQueryLimitation BOOLEAN NOT NULL DEFAULT 0, DefaultPreviewPaneTemplateID BIGINT
);

-- A field's links: LinkedEntity/LinkedEntityField look its value up in another entity; JoinedEntity/
-- JoinedField show a field of the record that the foreign key field JoinForeignKey points at.
CREATE TABLE IF NOT EXISTS EntityFields (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY,
  EntityID BIGINT NOT NULL, Name VARCHAR(100) NOT NULL, DisplayName VARCHAR(100),
  SQLDataType VARCHAR(30) NOT NULL DEFAULT 'varchar', SQLFieldScale INT, ExtendedType VARCHAR(30),
  IsRequired BOOLEAN NOT NULL DEFAULT 0, InTable BOOLEAN NOT NULL DEFAULT 1, Updateable BOOLEAN NOT NULL DEFAULT 1,
  EncryptData BOOLEAN NOT NULL DEFAULT 0, DefaultInView BOOLEAN NOT NULL DEFAULT 1, IsSequence BOOLEAN NOT NULL DEFAULT 0,
  AllowInPlaceEditing BOOLEAN NOT NULL DEFAULT 1, AllowSorting BOOLEAN NOT NULL DEFAULT 1, Sequence INT NOT NULL DEFAULT 0,
  LinkedEntity VARCHAR(100), LinkedEntityField VARCHAR(100), JoinedEntity VARCHAR(100), JoinedField VARCHAR(100),
  JoinForeignKey VARCHAR(100), LinkType INT NOT NULL DEFAULT 0, ParentLinkedValue VARCHAR(100), GUITypeSingleSelect INT NOT NULL DEFAULT 0,
  SupportsMultipleCurrencies BOOLEAN NOT NULL DEFAULT 0, CurrencyTypeField VARCHAR(200),
  UNIQUE (EntityID, Name)
);

-- Stored objects (assemblies, images, help files), written to a local folder when retrieved.
CREATE TABLE IF NOT EXISTS ObjectRepository (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY,
  Name VARCHAR(255) NOT NULL UNIQUE, FileName VARCHAR(255) NOT NULL, Content LONGBLOB NOT NULL
);

-- A process flow runs its steps in sequence; each step is a component (assembly and class).
-- A step whose result code is not among its SuccessResultCodes (comma separated; NULL = any) ends the
-- flow as failed.
CREATE TABLE IF NOT EXISTS ProcessFlows (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY,
  Name VARCHAR(100) NOT NULL, Description VARCHAR(500)
);

CREATE TABLE IF NOT EXISTS ProcessFlowSteps (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY,
  ProcessFlowID BIGINT NOT NULL, Sequence INT NOT NULL DEFAULT 0,
  AssemblyName VARCHAR(255) NOT NULL, ClassName VARCHAR(255) NOT NULL, SuccessResultCodes VARCHAR(100)
);

-- A step's input property: the context property named in ContextProperty, else the literal Value.
CREATE TABLE IF NOT EXISTS ProcessFlowStepProperties (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY,
  ProcessFlowStepID BIGINT NOT NULL, Name VARCHAR(100) NOT NULL,
  ContextProperty VARCHAR(100), Value VARCHAR(1000)
);

INSERT IGNORE INTO Entities (Name, DisplayName, BaseTable) VALUES ('Wizards', 'Wizards', 'Wizards');

-- Localised strings: one text per string and culture, found by its ID or by its key.
CREATE TABLE IF NOT EXISTS CultureStrings (
  CultureStringID BIGINT NOT NULL, CultureID INT NOT NULL, StringKey VARCHAR(200), Text VARCHAR(2000) NOT NULL,
  PRIMARY KEY (CultureStringID, CultureID), KEY (StringKey, CultureID)
);

-- A form template lays out one field control per row, in sequence, bound to the record's fields.
CREATE TABLE IF NOT EXISTS FormTemplates (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY, Name VARCHAR(100) NOT NULL, EntityID BIGINT
);

CREATE TABLE IF NOT EXISTS FormTemplateFields (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY, FormTemplateID BIGINT NOT NULL, FieldName VARCHAR(100) NOT NULL,
  Sequence INT NOT NULL DEFAULT 0
);
