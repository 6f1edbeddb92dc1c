-- The framework's own metadata: entities and their fields, the object repository and process flows.
-- BaseDatabase NULL means the database that the settings name.
CREATE TABLE IF NOT EXISTS Entities (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY,
  Name VARCHAR(100) NOT NULL UNIQUE, DisplayName VARCHAR(100),
  BaseTable VARCHAR(100) NOT NULL, BaseDatabase VARCHAR(64), FormTemplateID BIGINT
);

CREATE TABLE IF NOT EXISTS EntityFields (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY,
  EntityID BIGINT NOT NULL, Name VARCHAR(100) NOT NULL, DisplayName VARCHAR(100),
  SQLDataType VARCHAR(30) NOT NULL DEFAULT 'varchar', IsRequired BOOLEAN NOT NULL DEFAULT 0,
  InTable BOOLEAN NOT NULL DEFAULT 1, Sequence INT NOT NULL DEFAULT 0,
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
