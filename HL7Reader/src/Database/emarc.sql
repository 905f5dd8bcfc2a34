-- Counters and configuration
CREATE TABLE baseid (msgid INTEGER, logid INTEGER, errorid INTEGER, absrefid INTEGER, importid INTEGER, obxid INTEGER, pathid INTEGER, roleid INTEGER, authorizationid INTEGER, searchtermscombinedid INTEGER, searchtermssiteid INTEGER, postnegationid INTEGER, prenegationid INTEGER, spmid INTEGER);
CREATE TABLE preferences (filtercomplete INTEGER, filterreview INTEGER, filterconsult INTEGER, filterexported INTEGER, filternonreportable INTEGER, filternonrelevant INTEGER, optionalcolumn TEXT COLLATE NOCASE, pathreportnumberposition INTEGER, pathlabidposition INTEGER);
CREATE TABLE dbversion (version TEXT COLLATE NOCASE);
CREATE TABLE exceptionhandler (invalidsegment INTEGER, missingrequireddataitems INTEGER, invaliddatalength INTEGER, dataitemvalidation INTEGER, displaymessage INTEGER);
CREATE TABLE passwordpolicy (strongpassword INTEGER, validationexpression TEXT COLLATE NOCASE, validationdescription TEXT COLLATE NOCASE, passwordhistory INTEGER, passwordchangedays INTEGER, forcechangepasswordafterfirstlogin INTEGER);
CREATE TABLE validationrules (dataitem TEXT COLLATE NOCASE, validationfunction TEXT COLLATE NOCASE, functionparameter TEXT COLLATE NOCASE, itemusage TEXT COLLATE NOCASE);

-- Security
CREATE TABLE users (userid TEXT COLLATE NOCASE, name TEXT COLLATE NOCASE, passwordx TEXT COLLATE NOCASE, salt TEXT COLLATE NOCASE, logstatus INTEGER);
CREATE TABLE userrole (userid TEXT COLLATE NOCASE, role INTEGER);
CREATE TABLE role (roleid INTEGER, description TEXT COLLATE NOCASE);
CREATE TABLE applicationauthorization (id INTEGER, role INTEGER, functionid INTEGER);
CREATE TABLE "function" (code INTEGER, "function" TEXT COLLATE NOCASE);
CREATE TABLE lockmessage (msgid INTEGER, userid TEXT COLLATE NOCASE);

-- Messages, batches and logs
CREATE TABLE hl7messages (msgid INTEGER, importid INTEGER, message TEXT COLLATE NOCASE, processingstatus INTEGER, status TEXT COLLATE NOCASE, exported INTEGER, type INTEGER, reportabilitystatus INTEGER, notes TEXT COLLATE NOCASE, totalcancerterms INTEGER, totalnegatedcancerterms INTEGER, siteautocoded INTEGER, histologyautocoded INTEGER, behaviorautocoded INTEGER, autocodingstatus INTEGER, userid TEXT COLLATE NOCASE, reviewdate TEXT COLLATE NOCASE);
CREATE TABLE importlog (importid INTEGER, filename TEXT COLLATE NOCASE, labname TEXT COLLATE NOCASE, messagecount INTEGER, importdatetime TEXT COLLATE NOCASE, type INTEGER, status INTEGER, userid TEXT COLLATE NOCASE);
CREATE TABLE errorslog (errorid INTEGER, msgid INTEGER, errormessage TEXT COLLATE NOCASE, stampdatetime TEXT COLLATE NOCASE, errorcode INTEGER, sendingfacility TEXT COLLATE NOCASE);
CREATE TABLE errorcode (errcode INTEGER, description TEXT COLLATE NOCASE);
CREATE TABLE useractionlog (logid INTEGER, actioncode INTEGER, userid TEXT COLLATE NOCASE, msgid INTEGER, absrefid INTEGER, datetimestamp TEXT COLLATE NOCASE, comment TEXT COLLATE NOCASE);
CREATE TABLE reasonnonreportable (reason TEXT COLLATE NOCASE);

-- Map-driven tables (HL7 segments and parsed piped reports): key columns, then the data columns the code reads by name; add one TEXT COLLATE NOCASE column per datafieldname of the datamap / pipedelimitedmap rows, each name in one segment table only
CREATE TABLE msh (msgid INTEGER, pathlabid TEXT COLLATE NOCASE, messagecontrolid TEXT COLLATE NOCASE);
CREATE TABLE pid (msgid INTEGER, namelast TEXT COLLATE NOCASE, namefirst TEXT COLLATE NOCASE, sex TEXT COLLATE NOCASE, birthdate TEXT COLLATE NOCASE, medicalrecordnumber TEXT COLLATE NOCASE, socialsecuritynumber TEXT COLLATE NOCASE, addratdxnostreet TEXT COLLATE NOCASE, addratdxcity TEXT COLLATE NOCASE, addratdxstate TEXT COLLATE NOCASE, addratdxpostalcode TEXT COLLATE NOCASE, race1 TEXT COLLATE NOCASE, ethnicgroup TEXT COLLATE NOCASE);
CREATE TABLE pv1 (msgid INTEGER);
CREATE TABLE orc (pathid INTEGER, msgid INTEGER, pathordfacilityname TEXT COLLATE NOCASE, pathordfacilitynumber TEXT COLLATE NOCASE);
CREATE TABLE obr (pathid INTEGER, msgid INTEGER, pathreportnumber TEXT COLLATE NOCASE, pathdatespeccollection TEXT COLLATE NOCASE, specimenreceiveddatetime TEXT COLLATE NOCASE, resultschngdatetime TEXT COLLATE NOCASE, univserviceidentifier TEXT COLLATE NOCASE, pathordclientphyslicnum TEXT COLLATE NOCASE, pathordclientphyslastname TEXT COLLATE NOCASE, primarysurgeon TEXT COLLATE NOCASE, pathologistlicensenumber TEXT COLLATE NOCASE, pathologistlastname TEXT COLLATE NOCASE, pathologistfirstname TEXT COLLATE NOCASE, pathologistmiddlename TEXT COLLATE NOCASE);
CREATE TABLE obx (obxid INTEGER, pathid INTEGER, msgid INTEGER, spmid INTEGER, valuetype TEXT COLLATE NOCASE, observationidentifier TEXT COLLATE NOCASE, observationidentifiertext TEXT COLLATE NOCASE, observationvaluecode TEXT COLLATE NOCASE, observationvaluetext TEXT COLLATE NOCASE);
CREATE TABLE parsedpipedpathreport (msgid INTEGER, pathreportingfacid TEXT COLLATE NOCASE, pathreportnumber TEXT COLLATE NOCASE, pathdatespeccollection TEXT COLLATE NOCASE, namelast TEXT COLLATE NOCASE, namefirst TEXT COLLATE NOCASE, sex TEXT COLLATE NOCASE, pathtextdiagnosis TEXT COLLATE NOCASE, pathclinicalhistory TEXT COLLATE NOCASE, pathnatureofspecimen TEXT COLLATE NOCASE, pathgrosspathology TEXT COLLATE NOCASE, pathmicropathology TEXT COLLATE NOCASE, pathfinaldiagnosis TEXT COLLATE NOCASE, pathcommentsection TEXT COLLATE NOCASE, pathsupplreports TEXT COLLATE NOCASE, textstaging TEXT COLLATE NOCASE, filterindexedtext TEXT COLLATE NOCASE, siteindexedtext TEXT COLLATE NOCASE, histologyindexedtext TEXT COLLATE NOCASE, negatedfilters TEXT COLLATE NOCASE, negatedsites TEXT COLLATE NOCASE, negatedhistologies TEXT COLLATE NOCASE);

-- Report texts and abstracts
CREATE TABLE obxcombinedtexts (pathid INTEGER, msgid INTEGER, spmid INTEGER, pathfinaldiagnosis TEXT COLLATE NOCASE, pathtextdiagnosis TEXT COLLATE NOCASE, pathclinicalhistory TEXT COLLATE NOCASE, pathnatureofspecimen TEXT COLLATE NOCASE, pathgrosspathology TEXT COLLATE NOCASE, pathmicropathology TEXT COLLATE NOCASE, pathcommentsection TEXT COLLATE NOCASE, pathsupplreports TEXT COLLATE NOCASE, pathfinaldiagnosis_html TEXT COLLATE NOCASE, pathtextdiagnosis_html TEXT COLLATE NOCASE, pathclinicalhistory_html TEXT COLLATE NOCASE, pathnatureofspecimen_html TEXT COLLATE NOCASE, pathgrosspathology_html TEXT COLLATE NOCASE, pathmicropathology_html TEXT COLLATE NOCASE, pathcommentsection_html TEXT COLLATE NOCASE, pathsupplreports_html TEXT COLLATE NOCASE, filterindexedtext TEXT COLLATE NOCASE, negatedfilters TEXT COLLATE NOCASE, searchtermid TEXT COLLATE NOCASE, siteindexedtext TEXT COLLATE NOCASE, histologyindexedtext TEXT COLLATE NOCASE, negatedsites TEXT COLLATE NOCASE, negatedhistologies TEXT COLLATE NOCASE);
CREATE TABLE abstract (absrefid INTEGER, msgid INTEGER, abstract TEXT COLLATE NOCASE, comment TEXT COLLATE NOCASE, histology TEXT COLLATE NOCASE, site TEXT COLLATE NOCASE, behavior TEXT COLLATE NOCASE, grade TEXT COLLATE NOCASE, laterality TEXT COLLATE NOCASE);

-- NAACCR layout, mapping and display
CREATE TABLE naaccrtable (naaccr_item_no INTEGER, fieldname TEXT COLLATE NOCASE, description TEXT COLLATE NOCASE, prompting TEXT COLLATE NOCASE, promptingvalue TEXT COLLATE NOCASE, columnstart INTEGER, columnstop INTEGER, fieldlength INTEGER, justification TEXT COLLATE NOCASE);
CREATE TABLE abstractfields (naaccr_item_no INTEGER, sequence INTEGER, section TEXT COLLATE NOCASE, defaultvalue TEXT COLLATE NOCASE, critical INTEGER, backcolor TEXT COLLATE NOCASE, forecolor TEXT COLLATE NOCASE, prompt TEXT COLLATE NOCASE);
CREATE TABLE abstractsections (sectionname TEXT COLLATE NOCASE);
CREATE TABLE DATAMAP_2_5_1 (mapid INTEGER, hl7segment TEXT COLLATE NOCASE, hl7element TEXT COLLATE NOCASE, seq INTEGER, hl7elementname TEXT COLLATE NOCASE, hl7datatype TEXT COLLATE NOCASE, datafieldname TEXT COLLATE NOCASE, datatablename TEXT COLLATE NOCASE, fieldlength INTEGER, fieldselection TEXT COLLATE NOCASE, naaccritemno TEXT COLLATE NOCASE, naaccritemname TEXT COLLATE NOCASE, naaccrdefault TEXT COLLATE NOCASE, print INTEGER, conversion TEXT COLLATE NOCASE, itemusage TEXT COLLATE NOCASE);
CREATE TABLE DATAMAP (mapid INTEGER, hl7segment TEXT COLLATE NOCASE, hl7element TEXT COLLATE NOCASE, seq INTEGER, hl7elementname TEXT COLLATE NOCASE, hl7datatype TEXT COLLATE NOCASE, datafieldname TEXT COLLATE NOCASE, datatablename TEXT COLLATE NOCASE, fieldlength INTEGER, fieldselection TEXT COLLATE NOCASE, naaccritemno TEXT COLLATE NOCASE, naaccritemname TEXT COLLATE NOCASE, naaccrdefault TEXT COLLATE NOCASE, print INTEGER, conversion TEXT COLLATE NOCASE, itemusage TEXT COLLATE NOCASE);
CREATE TABLE pipedelimitedmap (naaccr_item_no INTEGER, naaccritemname TEXT COLLATE NOCASE, sequence INTEGER, datafieldname TEXT COLLATE NOCASE, datatype TEXT COLLATE NOCASE, fieldlength INTEGER, conversion TEXT COLLATE NOCASE);
CREATE TABLE pipepathdisplay (pipesequence INTEGER, displaysequence INTEGER);
CREATE TABLE reportelements (dataelement TEXT COLLATE NOCASE);
CREATE TABLE obxtextmap (obxtext TEXT COLLATE NOCASE, naaccrtext INTEGER);
CREATE TABLE rpsites (value TEXT COLLATE NOCASE, label TEXT COLLATE NOCASE);
CREATE TABLE histology3 (value TEXT COLLATE NOCASE, label TEXT COLLATE NOCASE);
CREATE TABLE behavior3 (value TEXT COLLATE NOCASE, label TEXT COLLATE NOCASE);

-- Search terms, negation and autocoding
CREATE TABLE search_terms_combined (emarcid INTEGER, naaccr_term_type INTEGER, searchterm TEXT COLLATE NOCASE, histology_code TEXT COLLATE NOCASE, histology TEXT COLLATE NOCASE, behavior TEXT COLLATE NOCASE, length INTEGER, emarc_filtering INTEGER, registry_filtering INTEGER, emarc_reportability INTEGER, registry_reportability INTEGER);
CREATE TABLE search_terms_sites (emarcid INTEGER, searchterm TEXT COLLATE NOCASE, sitecode TEXT COLLATE NOCASE, length INTEGER);
CREATE TABLE searchterms (id INTEGER, searchterm TEXT COLLATE NOCASE, histology TEXT COLLATE NOCASE, site TEXT COLLATE NOCASE, category TEXT COLLATE NOCASE, length INTEGER);
CREATE TABLE prenegation (id INTEGER, term TEXT COLLATE NOCASE, length INTEGER);
CREATE TABLE postnegation (id INTEGER, term TEXT COLLATE NOCASE, length INTEGER);
CREATE TABLE sitenegation (id INTEGER, term TEXT COLLATE NOCASE, length INTEGER);
CREATE TABLE behaviorautocode (id INTEGER, searchterm TEXT COLLATE NOCASE, code INTEGER, length INTEGER);
CREATE TABLE brain_terms (id INTEGER, searchterm TEXT COLLATE NOCASE, icdo3code TEXT COLLATE NOCASE);
CREATE TABLE skin_histology (id INTEGER, histology TEXT COLLATE NOCASE);
CREATE TABLE skin_site_nonreportable (site TEXT COLLATE NOCASE);
CREATE TABLE siteconfirmation (confirmingterm TEXT COLLATE NOCASE);
CREATE TABLE bb_histo_pairs (histo_pairs_low INTEGER, histo_pairs_high INTEGER, histo_pairs_preferred INTEGER);
CREATE TABLE general_histo_pairs (histo_pairs_low INTEGER, histo_pairs_high INTEGER, histo_pairs_preferred INTEGER);
CREATE TABLE sitepairs (site_pair_low TEXT COLLATE NOCASE, site_pair_high TEXT COLLATE NOCASE, site_pair_preferred TEXT COLLATE NOCASE);

-- Seed rows
INSERT INTO baseid (msgid, logid, errorid, absrefid, importid, obxid, pathid, roleid, authorizationid, searchtermscombinedid, searchtermssiteid, postnegationid, prenegationid, spmid) VALUES (1, 1, 1, 1, 1, 1, 1, 4, 200, 10000, 10000, 1000, 1000, 1);
INSERT INTO preferences (filtercomplete, filterreview, filterconsult, filterexported, filternonreportable, filternonrelevant, optionalcolumn, pathreportnumberposition, pathlabidposition) VALUES (1, 1, 1, 1, 1, 1, 'itemusage', 6651, 6666);
INSERT INTO dbversion (version) VALUES ('4.00.01');
INSERT INTO exceptionhandler (invalidsegment, missingrequireddataitems, invaliddatalength, dataitemvalidation, displaymessage) VALUES (2, 3, 5, 4, 0);
INSERT INTO passwordpolicy (strongpassword, validationexpression, validationdescription, passwordhistory, passwordchangedays, forcechangepasswordafterfirstlogin) VALUES (0, '', '', 0, 0, 0);
INSERT INTO errorcode (errcode, description) VALUES (1, 'Invalid data item'), (2, 'Missing required data item'), (3, 'Invalid data length'), (4, 'Invalid message structure');
INSERT INTO role (roleid, description) VALUES (1, 'Coder'), (2, 'Administrator'), (3, 'System Administrator');
INSERT INTO "function" (code, "function") VALUES (1, 'Import HL7 Files'), (2, 'Import Pipe Delimited Files'), (3, 'Poll Message Queue'), (4, 'View Message Queue'), (5, 'Test HL7 Messages'), (6, 'Test Pipe Delimited Files'), (7, 'Open Batches'), (8, 'Export Abstracts'), (9, 'Global Search'), (10, 'Review Consults'), (11, 'Manage Import Batches'), (12, 'View Audit Log'), (13, 'User Maintenance'), (14, 'Database and Message Queue Settings'), (15, 'Report Filtering and Autocoding Settings'), (16, 'Miscellaneous Settings'), (17, 'Setup Abstract Display'), (18, 'Setup HL7 Path Display'), (19, 'Setup Pipe Path Display'), (20, 'Query Search Terms'), (21, 'Update Search Terms'), (24, 'Query Negation Terms'), (25, 'Update Negation Terms'), (28, 'Change Own Password'), (29, 'Role Maintenance'), (30, 'Manage Password Policy'), (33, 'Manage Data Validation'), (34, 'Manage Error Handling'), (35, 'Remove All Nonreportables'), (36, 'Manage Roles');
INSERT INTO applicationauthorization (id, role, functionid) SELECT code, 3, code FROM "function";
INSERT INTO applicationauthorization (id, role, functionid) SELECT code + 100, 2, code FROM "function";
INSERT INTO users (userid, name, passwordx, salt, logstatus) VALUES ('admin', 'Administrator', '096A00F8B0064DE46369F727EE91FD8A69807E9B', 'W8ItYVjS', 0);
INSERT INTO userrole (userid, role) VALUES ('admin', 2), ('admin', 3);

-- Import of HL7 ORU reports: data map, NAACCR layout, printed elements, validation, search and negation terms, autocoding tables
INSERT INTO DATAMAP_2_5_1 (mapid, hl7segment, hl7element, seq, hl7elementname, hl7datatype, datafieldname, datatablename, fieldlength, fieldselection, naaccritemno, naaccritemname, naaccrdefault, print, conversion, itemusage) VALUES
 (1, 'MSH', 'MSH.4', 1, 'Sending Facility', 'HD', 'pathlabid', 'MSH', 60, '', '', 'Sending Facility', '', 1, '', 'R'),
 (2, 'MSH', 'MSH.10', 1, 'Message Control ID', 'ST', 'messagecontrolid', 'MSH', 50, '', '', 'Message Control ID', '', 1, '', 'R'),
 (3, 'PID', 'PID.3.1', 1, 'Medical Record Number', 'CX', 'medicalrecordnumber', 'PID', 11, '', '2300', 'Medical Record Number', '', 1, '', 'RE'),
 (4, 'PID', 'PID.5.1', 1, 'Patient Last Name', 'XPN', 'namelast', 'PID', 40, '', '2230', 'Name--Last', '', 1, '', 'R'),
 (5, 'PID', 'PID.5.2', 1, 'Patient First Name', 'XPN', 'namefirst', 'PID', 40, '', '2240', 'Name--First', '', 1, '', 'RE'),
 (6, 'PID', 'PID.7', 1, 'Date of Birth', 'TS', 'birthdate', 'PID', 8, '', '240', 'Birth Date', '', 1, 'NAACCRDATE', 'R'),
 (7, 'PID', 'PID.8', 1, 'Sex', 'IS', 'sex', 'PID', 1, '', '220', 'Sex', '', 1, 'LOOKUP("sexcodes")', 'RE'),
 (8, 'PID', 'PID.11.1', 1, 'Street Address', 'XAD', 'addratdxnostreet', 'PID', 60, '', '2330', 'Addr at DX--No & Street', '', 1, '', 'RE'),
 (9, 'PID', 'PID.11.3', 1, 'City', 'XAD', 'addratdxcity', 'PID', 50, '', '70', 'Addr at DX--City', '', 1, '', 'RE'),
 (10, 'PID', 'PID.11.4', 1, 'State', 'XAD', 'addratdxstate', 'PID', 2, '', '80', 'Addr at DX--State', '', 1, '', 'RE'),
 (11, 'PID', 'PID.11.5', 1, 'Postal Code', 'XAD', 'addratdxpostalcode', 'PID', 9, '', '100', 'Addr at DX--Postal Code', '', 1, '', 'RE'),
 (12, 'PID', 'PID.19', 1, 'Social Security Number', 'ST', 'socialsecuritynumber', 'PID', 9, '', '2320', 'Social Security Number', '', 1, '', 'RE'),
 (13, 'ORC', 'ORC.21.1', 1, 'Ordering Facility Name', 'XON', 'pathordfacilityname', 'ORC', 60, '', '', 'Ordering Facility Name', '', 1, '', 'RE'),
 (14, 'ORC', 'ORC.21.10', 1, 'Ordering Facility Number', 'XON', 'pathordfacilitynumber', 'ORC', 10, '', '', 'Ordering Facility Number', '', 1, '', 'RE'),
 (15, 'OBR', 'OBR.3.1', 1, 'Path Report Number', 'EI', 'pathreportnumber', 'OBR', 20, '', '7090', 'Path Report Number', '', 1, '', 'R'),
 (16, 'OBR', 'OBR.4.2', 1, 'Universal Service Identifier', 'CWE', 'univserviceidentifier', 'OBR', 60, '', '', 'Universal Service Identifier', '', 1, '', 'RE'),
 (17, 'OBR', 'OBR.7', 1, 'Specimen Collection Date', 'TS', 'pathdatespeccollection', 'OBR', 14, '', '7320', 'Path Date Spec Collection', '', 1, '', 'R'),
 (18, 'OBR', 'OBR.14', 1, 'Specimen Received Date', 'TS', 'specimenreceiveddatetime', 'OBR', 14, '', '', 'Specimen Received Date', '', 1, '', 'RE'),
 (19, 'OBR', 'OBR.22', 1, 'Report Date', 'TS', 'resultschngdatetime', 'OBR', 14, '', '', 'Report Date', '', 1, '', 'RE'),
 (20, 'OBX', 'OBX.2', 1, 'Value Type', 'ID', 'valuetype', 'OBX', 3, '', '', 'Value Type', '', 0, '', 'R'),
 (21, 'OBX', 'OBX.3.1', 1, 'Observation Identifier', 'CWE', 'observationidentifier', 'OBX', 20, '', '', 'Observation Identifier', '', 0, '', 'R'),
 (22, 'OBX', 'OBX.3.2', 1, 'Observation Name', 'CWE', 'observationidentifiertext', 'OBX', 100, '', '', 'Observation Name', '', 0, '', 'RE'),
 (23, 'OBX', 'OBX.5', 1, 'Observation Value', 'TX', 'observationvaluetext', 'OBX', 4000, '', '', 'Observation Value', '', 0, '', 'RE');
INSERT INTO DATAMAP SELECT * FROM DATAMAP_2_5_1;
CREATE TABLE sexcodes (hl7code TEXT COLLATE NOCASE, naaccrcode TEXT COLLATE NOCASE);
INSERT INTO sexcodes VALUES ('M', '1'), ('F', '2'), ('O', '3'), ('U', '9');
INSERT INTO naaccrtable (naaccr_item_no, fieldname, description, prompting, promptingvalue, columnstart, columnstop, fieldlength, justification) VALUES
 (70, 'addratdxcity', 'Addr at DX--City', 'F', '', 150, 169, 20, 'L'),
 (80, 'addratdxstate', 'Addr at DX--State', 'F', '', 170, 171, 2, 'L'),
 (100, 'addratdxpostalcode', 'Addr at DX--Postal Code', 'F', '', 172, 180, 9, 'L'),
 (220, 'sex', 'Sex', 'F', '', 225, 225, 1, 'L'),
 (240, 'birthdate', 'Birth Date', 'F', '', 230, 237, 8, 'L'),
 (400, 'primarysite', 'Primary Site', 'F', 'rpsites', 291, 294, 4, 'L'),
 (410, 'laterality', 'Laterality', 'F', '', 295, 295, 1, 'L'),
 (522, 'histology', 'Histologic Type ICD-O-3', 'F', 'histology3', 301, 304, 4, 'L'),
 (523, 'behavior', 'Behavior Code ICD-O-3', 'T', 'behavior3', 305, 305, 1, 'L'),
 (440, 'grade', 'Grade', 'F', '', 306, 306, 1, 'L'),
 (2230, 'namelast', 'Name--Last', 'F', '', 2000, 2024, 25, 'L'),
 (2240, 'namefirst', 'Name--First', 'F', '', 2025, 2038, 14, 'L'),
 (2300, 'medicalrecordnumber', 'Medical Record Number', 'F', '', 2100, 2110, 11, 'L'),
 (2320, 'socialsecuritynumber', 'Social Security Number', 'F', '', 2111, 2119, 9, 'L'),
 (2330, 'addratdxnostreet', 'Addr at DX--No & Street', 'F', '', 2120, 2179, 60, 'L'),
 (7090, 'pathreportnumber', 'Path Report Number', 'F', '', 6651, 6665, 15, 'L'),
 (7320, 'pathdatespeccollection', 'Path Date Spec Collection', 'F', '', 6681, 6694, 14, 'L');
INSERT INTO reportelements (dataelement) VALUES ('MSH.4'), ('PID.3.1'), ('PID.5.1'), ('PID.5.2'), ('PID.7'), ('PID.8'), ('PID.11.3'), ('PID.11.4'), ('ORC.21.1'), ('OBR.3.1'), ('OBR.7'), ('OBR.14');
INSERT INTO validationrules (dataitem, validationfunction, functionparameter, itemusage) VALUES ('PID.7', 'ISPRIORDATE', '', 'R');
INSERT INTO search_terms_combined (emarcid, naaccr_term_type, searchterm, histology_code, histology, behavior, length, emarc_filtering, registry_filtering, emarc_reportability, registry_reportability) VALUES
 (1, 99999, 'adenocarcinoma', '8140', '8140', '3', 14, 1, 1, 1, 1),
 (2, 99999, 'carcinoma', '8010', '8010', '3', 9, 1, 1, 1, 1),
 (3, 99999, 'ductal carcinoma', '8500', '8500', '3', 16, 1, 1, 1, 1),
 (4, 99999, 'squamous cell carcinoma', '8070', '8070', '3', 23, 1, 1, 1, 1),
 (5, 99999, 'melanoma', '8720', '8720', '3', 8, 1, 1, 1, 1),
 (6, 99999, 'lymphoma', '9590', '9590', '3', 8, 1, 1, 1, 1),
 (7, 99999, 'malignancy', '', NULL, '', 10, 1, 1, 1, 1),
 (8, 99999, 'cancer', '8000', '8000', '3', 6, 1, 1, 1, 1);
INSERT INTO search_terms_sites (emarcid, searchterm, sitecode, length) VALUES
 (1, 'breast', 'C509', 6), (2, 'lung', 'C349', 4), (3, 'colon', 'C189', 5), (4, 'prostate', 'C619', 8), (5, 'skin', 'C449', 4), (6, 'brain', 'C719', 5);
INSERT INTO prenegation (id, term, length) VALUES (1, 'no evidence of', 14), (2, 'negative for', 12), (3, 'free of', 7), (4, 'without', 7), (5, 'no', 2);
INSERT INTO postnegation (id, term, length) VALUES (1, 'ruled out', 9), (2, 'is not seen', 11), (3, 'is negative', 11);
INSERT INTO behaviorautocode (id, searchterm, code, length) VALUES (1, 'in situ', 2, 7), (2, 'invasive', 3, 8), (3, 'metastatic', 3, 10);
INSERT INTO brain_terms (id, searchterm, icdo3code) VALUES (1, 'brain', 'C719');
INSERT INTO skin_histology (id, histology) VALUES (1, '8070'), (2, '8090');
INSERT INTO skin_site_nonreportable (site) VALUES ('C449');
INSERT INTO siteconfirmation (confirmingterm) VALUES ('primary');
INSERT INTO general_histo_pairs (histo_pairs_low, histo_pairs_high, histo_pairs_preferred) VALUES (8010, 8140, 8140), (8010, 8500, 8500), (8140, 8500, 8500), (8000, 8010, 8010), (8000, 8140, 8140);
INSERT INTO bb_histo_pairs (histo_pairs_low, histo_pairs_high, histo_pairs_preferred) VALUES (94003, 94403, 94403);
INSERT INTO sitepairs (site_pair_low, site_pair_high, site_pair_preferred) VALUES ('C189', 'C509', 'C509');

-- Import of pipe-delimited pathology reports: delimited map (field positions, dates, lengths) and the fields the Workbench shows
INSERT INTO pipedelimitedmap (naaccr_item_no, naaccritemname, sequence, datafieldname, datatype, fieldlength, conversion) VALUES
 (7010, 'Path--Reporting Fac ID', 3, 'pathreportingfacid', 'A', 15, NULL),
 (2230, 'Name--Last', 5, 'namelast', 'A', 40, NULL),
 (2240, 'Name--First', 6, 'namefirst', 'A', 40, NULL),
 (220, 'Sex', 9, 'sex', 'A', 1, NULL),
 (7090, 'Path Report Number', 23, 'pathreportnumber', 'A', 20, NULL),
 (7320, 'Path Date Spec Collection', 24, 'pathdatespeccollection', 'D', 8, NULL),
 (NULL, 'Text Diagnosis', 54, 'PATHTEXTDIAGNOSIS', 'T', NULL, NULL),
 (NULL, 'Clinical History', 55, 'PATHCLINICALHISTORY', 'T', NULL, NULL),
 (NULL, 'Nature of Specimen', 56, 'PATHNATUREOFSPECIMEN', 'T', NULL, NULL),
 (NULL, 'Gross Pathology', 57, 'PATHGROSSPATHOLOGY', 'T', NULL, NULL),
 (NULL, 'Micro Pathology', 58, 'PATHMICROPATHOLOGY', 'T', NULL, NULL),
 (NULL, 'Final Diagnosis', 59, 'PATHFINALDIAGNOSIS', 'T', NULL, NULL),
 (NULL, 'Comment Section', 60, 'PATHCOMMENTSECTION', 'T', NULL, NULL),
 (NULL, 'Supplemental Reports', 61, 'PATHSUPPLREPORTS', 'T', NULL, NULL),
 (NULL, 'Text--Staging', 62, 'TEXTSTAGING', 'T', NULL, NULL);
INSERT INTO pipepathdisplay (pipesequence, displaysequence) VALUES (23, 1), (5, 2), (6, 3), (24, 4), (59, 5);

-- Abstracting and export of abstracts: the abstract's fields and sections, the primary site and histology lookups
INSERT INTO abstractsections (sectionname) VALUES ('Patient'), ('Tumor'), ('Pathology report');
INSERT INTO abstractfields (naaccr_item_no, sequence, section, defaultvalue, critical, backcolor, forecolor, prompt) VALUES
 (2230, 1, 'Patient', '', 1, '', '', ''),
 (2240, 2, 'Patient', '', 0, '', '', ''),
 (240, 3, 'Patient', '', 1, '', '', ''),
 (220, 4, 'Patient', '', 1, '', '', ''),
 (400, 5, 'Tumor', '', 1, '', '', ''),
 (522, 6, 'Tumor', '', 1, '', '', ''),
 (523, 7, 'Tumor', '', 1, '', '', ''),
 (410, 8, 'Tumor', '', 0, '', '', ''),
 (440, 9, 'Tumor', '', 0, '', '', ''),
 (7090, 10, 'Pathology report', '', 1, '', '', ''),
 (7320, 11, 'Pathology report', '', 0, '', '', '');
INSERT INTO rpsites (value, label) VALUES ('C180', 'Cecum'), ('C187', 'Sigmoid colon'), ('C189', 'Colon, NOS'), ('C341', 'Upper lobe, lung'), ('C349', 'Lung, NOS'), ('C440', 'Skin of lip, NOS'), ('C449', 'Skin, NOS'), ('C504', 'Upper-outer quadrant of breast'), ('C509', 'Breast, NOS'), ('C619', 'Prostate gland'), ('C719', 'Brain, NOS');
INSERT INTO histology3 (value, label) VALUES ('8000', 'Neoplasm, malignant'), ('8010', 'Carcinoma, NOS'), ('8070', 'Squamous cell carcinoma, NOS'), ('8090', 'Basal cell carcinoma, NOS'), ('8140', 'Adenocarcinoma, NOS'), ('8500', 'Infiltrating duct carcinoma, NOS'), ('8720', 'Malignant melanoma, NOS'), ('9590', 'Malignant lymphoma, NOS');
INSERT INTO behavior3 (value, label) VALUES ('0', 'Benign'), ('1', 'Uncertain whether benign or malignant'), ('2', 'In situ'), ('3', 'Malignant');
