CREATE TABLE dbo.Message$Document (DocId int PRIMARY KEY, CurrentSequence int, IsCheckedOut smallint,
  CheckedOutById int, Remarks varchar(4000));
