-- A little sample data for working mode L: two users (one inactive), Classic storage, one group,
-- a service-queue document and a Files row waiting to be signed.
INSERT INTO users (username, password, active) VALUES ('signer', 'tajna', 1);
INSERT INTO users (username, password, active) VALUES ('neaktivan', 'tajna', 0);
INSERT INTO config (solrifen_type, solrifen_url, solrifen_app_id, solrifen_username, solrifen_password)
    VALUES ('Classic', 'http://127.0.0.1:8085/', 'ldsign', 'signer', 'tajna');
INSERT INTO signer_group (naziv, uvjet) VALUES ('Parnični', 'spis LIKE ''P-%''');
INSERT INTO karton (guid, spis) VALUES ('11111111-0000-0000-0000-000000000001', 'P-1/24');
INSERT INTO karton (guid, spis) VALUES ('11111111-0000-0000-0000-000000000002', 'R-7/24');
INSERT INTO Service_queue (guid, parent_guid, status, main_status_level)
    VALUES ('22222222-0000-0000-0000-000000000001', '11111111-0000-0000-0000-000000000001', 'APPROVED', 0);
INSERT INTO PropertyList (parent_guid, property_name, property_level, property_type_guid, value_type, value_char)
    VALUES ('22222222-0000-0000-0000-000000000001', 'FILE', 0, '33333333-0000-0000-0000-000000000001', 'C', 'spisi\ugovor.txt');
INSERT INTO PropertyList (parent_guid, property_name, property_level, property_type_guid, value_type, value_bit)
    VALUES ('22222222-0000-0000-0000-000000000001', 'APPROVED', 0, '33333333-0000-0000-0000-000000000001', 'B', 1);
INSERT INTO Files (parent_guid, folder, filename, for_sign)
    VALUES ('11111111-0000-0000-0000-000000000002', 'predmeti', 'tuzba.txt', 1);
