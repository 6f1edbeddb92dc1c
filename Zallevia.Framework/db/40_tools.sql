-- Tables of the list view's tools: alerts and lists of records. Merging records follows EntityLinks
-- (30_records.sql).

-- An alert that a user keeps on an entity, added from a view (AlertLinkID) and optionally a record.
CREATE TABLE IF NOT EXISTS Alerts (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY,
  EntityID BIGINT NOT NULL, AlertLinkID BIGINT, RecordID BIGINT, UserID BIGINT,
  Description VARCHAR(1000) NOT NULL, Created DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  KEY (EntityID)
);

-- A named list of records of one entity.
CREATE TABLE IF NOT EXISTS Lists (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY,
  EntityID BIGINT NOT NULL, Name VARCHAR(200) NOT NULL, UserID BIGINT,
  KEY (EntityID)
);
