CREATE TABLE dbo.LORRETOR_NonTechnicaldetails2 (ProposalId int, Objections712 text, ObjectionPRC text,
  ObjectionDemarcation text, ObjectionTitleSearch text, ObjectionBForm text, ObjectionULC text, ObjectionDA text,
  ObjectionNAOrder text, ObjectionMahada text, ObjectionDPOpinion text, ObjectionTPOpion text, ObjectionLAQ text,
  PlotGeneralDtls text, ObjectionTaxClrnce text, ObjectionFireNoc text, ObjectionCharityNoc text,
  ObjectionDrainageNoc text, ObjectionSocietyNoc text, ObjectionTenemntNoc text, ObjectionWaterNoc text,
  ObjectionDvpZoning text, ObjectionSE text, ObjectionLEArch text, ObjectionDvpLyout text, ObjectionPlotAmal text,
  ObjectionPlotSubDiv text, ObjectionStructStability text, ObjectionWtrYeild text, ObjectionWtrPotability text,
  ObjectionWtrSupply text, ObjectionIndeminityBond text, ObjectionAffidavit text, ObjectionAllotmentLtr text,
  ObjectionAuthorityltr text, ExtraFld5 text, ExtraFld6 text, ExtraFld7 text, ExtraFld8 text, ExtraFld9 text);
