CREATE TABLE dbo.Mst_PostArea (LocationId int, PostId int);
