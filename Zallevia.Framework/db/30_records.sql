-- Record services: links between entities, entity attributes and the history of record saves.

-- A child entity's LinkField holds the ID of a parent entity's record. With a SubTypeName the children
-- are the parent's sub-type records: loaded, saved and deleted with it, kept in SortField order when
-- one is named. Without one the children are dependencies that keep the parent from being deleted.
CREATE TABLE IF NOT EXISTS EntityLinks (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY,
  ParentEntity VARCHAR(100) NOT NULL, SubTypeName VARCHAR(100), ChildEntity VARCHAR(100) NOT NULL,
  LinkField VARCHAR(100) NOT NULL, SortField VARCHAR(100),
  UNIQUE (ParentEntity, ChildEntity, LinkField)
);

INSERT IGNORE INTO EntityLinks (ParentEntity, SubTypeName, ChildEntity, LinkField, SortField) VALUES
  ('Views', 'ViewFields', 'ViewFields', 'ViewID', 'Sequence'),
  ('Views', 'ViewSorts', 'ViewSorts', 'ViewID', 'Sequence');

-- Named settings of an entity (or of a group of settings that is named like one).
CREATE TABLE IF NOT EXISTS EntityAttributes (
  Entity VARCHAR(100) NOT NULL, Name VARCHAR(100) NOT NULL, Value VARCHAR(2000),
  PRIMARY KEY (Entity, Name)
);

-- One row per save of a record: what was done (ADD or UPDATE), by whom and when.
CREATE TABLE IF NOT EXISTS RecordHistory (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY,
  EntityName VARCHAR(100) NOT NULL, RecordID BIGINT NOT NULL, Action VARCHAR(10) NOT NULL,
  UserID BIGINT, UserName VARCHAR(100), SavedAt DATETIME NOT NULL,
  KEY (EntityName, RecordID)
);
