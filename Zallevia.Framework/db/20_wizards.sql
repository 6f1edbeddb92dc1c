-- Wizard metadata read by the wizard engine (002) through spGetWizardMetadata and spCanUserRunWizard.
CREATE TABLE IF NOT EXISTS Wizards (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY,
  Name VARCHAR(100) NOT NULL, Description VARCHAR(500), Comments VARCHAR(500),
  NameCultureStringID BIGINT, DescriptionCultureStringID BIGINT,
  TargetEntityID BIGINT, TargetEntity VARCHAR(100), EntityID BIGINT, ApplicationID BIGINT,
  StartProcessFlowID BIGINT, FinishProcessFlowID BIGINT, CancelProcessFlowID BIGINT,
  Width BIGINT, Height INT,
  HelpURL VARCHAR(255), HelpObject VARCHAR(255), Icon VARCHAR(255), WizardImage VARCHAR(255),
  AllowModify BOOLEAN, ShowFirstStep BOOLEAN, ShowHelp BOOLEAN, ShowCancel BOOLEAN DEFAULT 1,
  ShowBack BOOLEAN DEFAULT 1, ShowNext BOOLEAN DEFAULT 1, ShowFinish BOOLEAN DEFAULT 1, IsModal BOOLEAN,
  ShowStepList BOOLEAN, ShowInTaskBar BOOLEAN, ShowIcon BOOLEAN, ShowMinimizeButton BOOLEAN,
  ShowMaximizeButton BOOLEAN, AskUserToRepeat BOOLEAN, Resizable BOOLEAN,
  ImageDisplayMode VARCHAR(30), CancelMode VARCHAR(30), StartMode VARCHAR(30), FinishMode VARCHAR(30), Scope VARCHAR(30),
  ProcessorObject VARCHAR(255), ProcessorClass VARCHAR(255), ProcessorAssembly VARCHAR(255),
  WindowsObject VARCHAR(255), WindowsClass VARCHAR(255), WindowsAssembly VARCHAR(255),
  WebObject VARCHAR(255), WebClass VARCHAR(255), WebAssembly VARCHAR(255)
);

CREATE TABLE IF NOT EXISTS WizardPages (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY,
  WizardID BIGINT NOT NULL, Sequence BIGINT NOT NULL DEFAULT 0,
  Code VARCHAR(50), Name VARCHAR(100), Description VARCHAR(500), DisplayCultureStringID VARCHAR(20),
  Width BIGINT, Height BIGINT, FormTemplateID BIGINT, FormTemplateWidth BIGINT, FormTemplateHeight BIGINT
);

-- Type: BeforeNext, AfterNext, BeforeBack, AfterBack, BeforeFinish, AfterFinish, BeforeCancel, ...
CREATE TABLE IF NOT EXISTS WizardPageProcessFlows (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY,
  WizardID BIGINT NOT NULL, WizardPageID BIGINT NOT NULL, Sequence BIGINT NOT NULL DEFAULT 0,
  Type VARCHAR(30) NOT NULL, ProcessFlowID BIGINT, Comments VARCHAR(500)
);

CREATE TABLE IF NOT EXISTS WizardPageMessageBoxButtonActions (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY,
  WizardPageProcessFlowID BIGINT NOT NULL, Sequence BIGINT NOT NULL DEFAULT 0,
  MessageBoxButtonID INT NOT NULL, ResultCode VARCHAR(50), ProcessFlowID BIGINT, GoToPageCode VARCHAR(50),
  DisplayEntityRecordEntity VARCHAR(100), DisplayEntityRecordUseEntityGE BOOLEAN, DisplayEntityRecordID BIGINT,
  Comments VARCHAR(500)
);

-- A wizard with no rows here may be run by every user; otherwise only by the users listed.
CREATE TABLE IF NOT EXISTS WizardUsers (
  WizardID BIGINT NOT NULL, UserID BIGINT NOT NULL, PRIMARY KEY (WizardID, UserID)
);

DELIMITER //
CREATE OR REPLACE PROCEDURE spGetWizardMetadata()
BEGIN
  SELECT * FROM Wizards ORDER BY ID;
  SELECT p.*, NULL AS FormTemplateID_Name FROM WizardPages p ORDER BY p.WizardID, p.Sequence, p.ID;
  SELECT f.*, pf.Name AS ProcessFlowID_Name
    FROM WizardPageProcessFlows f LEFT JOIN ProcessFlows pf ON pf.ID = f.ProcessFlowID
    ORDER BY f.WizardPageID, f.Sequence, f.ID;
  SELECT a.*, f.WizardID, f.WizardPageID,
         ELT(a.MessageBoxButtonID, 'Ok', 'Yes', 'No', 'Cancel') AS MessageBoxButton,
         ELT(a.MessageBoxButtonID, 'Ok', 'Yes', 'No', 'Cancel') AS Type,
         pf.Name AS ProcessFlowID_Name
    FROM WizardPageMessageBoxButtonActions a
    JOIN WizardPageProcessFlows f ON f.ID = a.WizardPageProcessFlowID
    LEFT JOIN ProcessFlows pf ON pf.ID = a.ProcessFlowID
    ORDER BY a.WizardPageProcessFlowID, a.Sequence, a.ID;
END //

CREATE OR REPLACE PROCEDURE spCanUserRunWizard(IN WizardID BIGINT, IN UserID BIGINT, OUT Authorized BOOLEAN)
BEGIN
  SET Authorized = EXISTS(SELECT 1 FROM Wizards w WHERE w.ID = WizardID)
    AND (NOT EXISTS(SELECT 1 FROM WizardUsers u WHERE u.WizardID = WizardID)
         OR EXISTS(SELECT 1 FROM WizardUsers u WHERE u.WizardID = WizardID AND u.UserID = UserID));
END //
DELIMITER ;
