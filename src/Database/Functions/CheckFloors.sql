-- CheckFloors(building, certificate): 1 when a floor of that previous-sanction building is under that certificate, else 0.
CREATE FUNCTION dbo.CheckFloors(pBuildingId int, pCertificateId int) RETURNS int LANGUAGE sql STABLE AS $$
  SELECT CASE WHEN EXISTS (SELECT 1 FROM dbo.ELLANO_SANCTIONBUILDINGFLR WHERE ParentID = pBuildingId
    AND CertificateID = pCertificateId) THEN 1 ELSE 0 END;
$$;
