-- The example's data: a Contacts entity with records, its form templates, and a two-page wizard
-- that creates a contact (a BeforeNext flow on the first page, a finish that saves the record).
CREATE TABLE IF NOT EXISTS Contacts (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY, Name VARCHAR(100) NOT NULL, Email VARCHAR(100), Phone VARCHAR(30), City VARCHAR(60)
);
INSERT IGNORE INTO Contacts (ID, Name, Email, Phone, City) VALUES
  (1, 'Ada Lovelace', 'ada@example.org', '555-0101', 'London'),
  (2, 'Alan Turing', 'alan@example.org', '555-0102', 'Wilmslow'),
  (3, 'Grace Hopper', 'grace@example.org', '555-0103', 'Arlington');

INSERT IGNORE INTO FormTemplates (ID, Name, EntityID) VALUES (1, 'Contact', NULL), (2, 'Contact name', NULL), (3, 'Contact details', NULL);
INSERT IGNORE INTO Entities (ID, Name, DisplayName, BaseTable, FormTemplateID) VALUES (100, 'Contacts', 'Contacts', 'Contacts', 1);
UPDATE FormTemplates SET EntityID = 100 WHERE ID IN (1, 2, 3);
INSERT IGNORE INTO EntityFields (ID, EntityID, Name, DisplayName, SQLDataType, IsRequired, Sequence) VALUES
  (1001, 100, 'Name', 'Name', 'nvarchar', 1, 1), (1002, 100, 'Email', 'E-mail', 'nvarchar', 0, 2),
  (1003, 100, 'Phone', 'Phone', 'nvarchar', 0, 3), (1004, 100, 'City', 'City', 'nvarchar', 0, 4);
INSERT IGNORE INTO FormTemplateFields (ID, FormTemplateID, FieldName, Sequence) VALUES
  (1, 1, 'Name', 1), (2, 1, 'Email', 2), (3, 1, 'Phone', 3), (4, 1, 'City', 4),
  (5, 2, 'Name', 1), (6, 2, 'Email', 2), (7, 3, 'Phone', 1), (8, 3, 'City', 2);

INSERT IGNORE INTO CultureStrings (CultureStringID, CultureID, StringKey, Text) VALUES
  (1, 1033, 'ValueIsRequired', 'is required.'), (2, 1033, 'IsInvalid', 'is invalid.'),
  (3, 1033, 'FieldValidationMsgUI', 'Please correct these fields:\n{0}'), (4, 1033, 'StrZallevia', 'Generic Wizard'),
  (5, 1033, 'RecordAsNotCompleteUI', 'The record is not complete. Close the wizard?'),
  (6, 1033, 'WizardProcessingErrorUI', 'An error occurred while processing this wizard step.');

-- BeforeNext on the first page: SetWizardResult moves to the page whose code the step names.
INSERT IGNORE INTO ProcessFlows (ID, Name) VALUES (1, 'Go to details');
INSERT IGNORE INTO ProcessFlowSteps (ID, ProcessFlowID, Sequence, AssemblyName, ClassName, SuccessResultCodes) VALUES
  (1, 1, 1, 'ZalleviaFrameworkGenericWizard', 'Zallevia.Framework.GenericWizard.SetWizardResult', '4');
INSERT IGNORE INTO ProcessFlowStepProperties (ID, ProcessFlowStepID, Name, ContextProperty, Value) VALUES
  (1, 1, 'WizardPageResult', 'Result', NULL), (2, 1, 'Result', NULL, 'ContinueToSpecifiedPage'),
  (3, 1, 'GoToPageCode', NULL, 'DETAILS');

INSERT IGNORE INTO Wizards (ID, Name, Description, TargetEntity, TargetEntityID, EntityID, AllowModify, ShowFirstStep,
    ShowHelp, ShowStepList, ShowIcon, IsModal, ImageDisplayMode, CancelMode, FinishMode, Width, Height) VALUES
  (1, 'New contact', 'Creates a contact', 'Contacts', 100, 100, 1, 0, 0, 1, 0, 1, 'None', 'CloseForm', 'SaveEntity', 560, 300);
INSERT IGNORE INTO WizardPages (ID, WizardID, Sequence, Code, Name, FormTemplateID) VALUES
  (1, 1, 1, 'NAME', 'Name', 2), (2, 1, 2, 'DETAILS', 'Details', 3);
INSERT IGNORE INTO WizardPageProcessFlows (ID, WizardID, WizardPageID, Sequence, Type, ProcessFlowID) VALUES
  (1, 1, 1, 1, 'BeforeNext', 1);
