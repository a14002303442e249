CREATE TABLE dbo.BPTMC_DiscretionMaster (RuleID serial PRIMARY KEY, RuleDescription varchar(500), Type varchar(50));
