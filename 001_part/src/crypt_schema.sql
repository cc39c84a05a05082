CREATE TABLE companyDetails (cif TEXT PRIMARY KEY, cert_blob BLOB NOT NULL);
