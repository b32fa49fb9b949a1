-- Tables that LegalDocumentSign reads and writes in working mode L (SQL Server).
CREATE TABLE users (
    guid uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
    username varchar(100) NOT NULL,
    password varchar(100) NOT NULL,
    active bit NOT NULL DEFAULT 1
);
CREATE TABLE config (
    guid uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
    solrifen_type varchar(20),
    solrifen_url varchar(400),
    solrifen_app_id varchar(100),
    solrifen_username varchar(100),
    solrifen_password varchar(100)
);
CREATE TABLE signer_group (
    guid uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
    naziv varchar(100) NOT NULL,
    uvjet varchar(4000)
);
CREATE TABLE karton (
    guid uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
    spis varchar(100)
);
CREATE TABLE Service_queue (
    guid uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
    parent_guid uniqueidentifier,
    status varchar(20),
    main_status_level int
);
CREATE TABLE PropertyList (
    guid uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
    parent_guid uniqueidentifier,
    property_name varchar(50),
    property_level int NOT NULL DEFAULT 0,
    property_type_guid uniqueidentifier,
    value_type varchar(1),
    value_char varchar(1000),
    value_bit bit
);
CREATE TABLE Files (
    guid uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
    parent_guid uniqueidentifier,
    folder varchar(400),
    filename varchar(400),
    for_sign bit NOT NULL DEFAULT 0,
    signed bit NOT NULL DEFAULT 0,
    signed_date datetime
);
