-- The dashboard's database (PostgreSQL). Every statement may run again: the start command applies
-- this file each time.

-- Settings: one hospital-settings row and the catalogue of the panels the page knows.
CREATE TABLE IF NOT EXISTS hospital_settings (hms_path varchar(200) NOT NULL, ho_code varchar(20) NOT NULL);
INSERT INTO hospital_settings SELECT '/', 'HO1' WHERE NOT EXISTS (SELECT 1 FROM hospital_settings);

CREATE TABLE IF NOT EXISTS dashboard_catalogue (db_code varchar(20) PRIMARY KEY, dbc_uniqueid varchar(50) NOT NULL UNIQUE, dbc_displayname varchar(100) NOT NULL, dbc_dashboardnote varchar(200) NOT NULL, graphdimension varchar(10) NOT NULL, graphtype varchar(20) NOT NULL, module varchar(10) NOT NULL);
INSERT INTO dashboard_catalogue VALUES
  ('DB01', 'InsProcedureStatus', 'Procedure Pre-Authorisation', 'Procedure requests by status', '2D', 'Column', 'IN'),
  ('DB02', 'InsSurgeryStatus', 'Surgery Pre-Authorisation', 'Surgery requests by status', '2D', 'Column', 'IN'),
  ('DB03', 'InsPreApprovalStatus', 'Pre-Approval', 'Pre-approval requests by status', '2D', 'Column', 'IN'),
  ('DB04', 'InsUploadedFilesStatus', 'Uploaded Claim Files', 'Claim files uploaded', '2D', 'Column', 'IN'),
  ('DB05', 'InsHoldedClaimBillStatus', 'Held Claim Bills', 'Bills held back from submission', '2D', 'Column', 'IN'),
  ('DB06', 'InsSubmittedClaimBIlls', 'Submitted Claim Bills', 'Bills by payment', '2D', 'Column', 'IN'),
  ('DB07', 'InsEclaimSubBillsDetails', 'Submitted Claim Files', 'Bills and amount submitted', '2D', 'Column', 'IN'),
  ('DB08', 'InsResubFilesStatus', 'Resubmitted Claim Files', 'Claim files resubmitted', '2D', 'Column', 'IN'),
  ('DB09', 'InsReimbursmentStatus', 'Reimbursement Requests', 'Reimbursement requests by stage', '2D', 'Column', 'IN'),
  ('DB10', 'EMRRejectionDetails', 'Rejection Details', 'Rejected amount by denial code', '2D', 'Column', 'IN'),
  ('DB11', 'EMRRejectionSummary', 'Rejection Summary', 'Billed, paid and rejected amounts', '2D', 'Column', 'IN'),
  ('DB12', 'SpecialityRejection', 'Speciality Rejection', 'Rejected amount by speciality', '2D', 'Column', 'IN'),
  ('DB13', 'ExpDoctorDetails', 'Doctor Registration Expiry', 'Registrations expiring', '2D', 'Table', 'IN'),
  ('DB14', 'ExpHospitalDetails', 'Hospital Licence Expiry', 'Licences expiring', '2D', 'Table', 'IN'),
  ('DB15', 'InitialRejectionDetails', 'Initial Rejection', 'Rejected amount at first remittance', '2D', 'Column', 'IN'),
  ('DB16', 'FinalRejectionDetails', 'Final Rejection', 'Rejected amount at latest remittance', '2D', 'Column', 'IN'),
  ('DB17', 'InitialRejectionTrendAnalysis', 'Initial Rejection Trend', 'Monthly rejection % at first remittance', '2D', 'Line', 'IN'),
  ('DB18', 'FinalRejectionTrendAnalysis', 'Final Rejection Trend', 'Monthly rejection % at latest remittance', '2D', 'Line', 'IN'),
  ('DB19', 'NonRecoverableClaimSummery', 'Non Recoverable Claims', 'Amount still rejected by month', '2D', 'Table', 'IN')
ON CONFLICT DO NOTHING;

-- Users, their dashboard groups and panels, and licences: rows whoever runs the site puts in.
CREATE TABLE IF NOT EXISTS user_dashboard_group (user_code varchar(20) NOT NULL, ho_code varchar(20) NOT NULL, grp_key varchar(20) NOT NULL);
CREATE TABLE IF NOT EXISTS dashboard_group_panel (grp_key varchar(20) NOT NULL, db_code varchar(20) NOT NULL REFERENCES dashboard_catalogue, display_order int NOT NULL);
CREATE TABLE IF NOT EXISTS hospital_licence (hoc_code varchar(20) NOT NULL, hoc_name varchar(100) NOT NULL, sender_id varchar(50), exp_date date NOT NULL);

-- Requests: stage is REQ, CHK, ACK or RET; the statuses are the letters the charts count.
CREATE TABLE IF NOT EXISTS reimbursement_request (req_no varchar(20) NOT NULL, req_date date NOT NULL, stage varchar(3) NOT NULL);
CREATE TABLE IF NOT EXISTS procedure_request (req_no varchar(20) NOT NULL, req_date date NOT NULL, inc_close char(1) NOT NULL);
CREATE TABLE IF NOT EXISTS surgery_request (req_no varchar(20) NOT NULL, req_date date NOT NULL, ins_status char(1) NOT NULL);
CREATE TABLE IF NOT EXISTS pre_request (req_no varchar(20) NOT NULL, req_date date NOT NULL, prereq_status char(1) NOT NULL);

-- Claim files (fstatus '1' is a resubmission) and bills held back from submission or resubmission.
CREATE TABLE IF NOT EXISTS eclaim_file (file_name varchar(100) NOT NULL, upload_date date NOT NULL, fstatus char(1) NOT NULL, netamt numeric(14,2) NOT NULL, rec_count int NOT NULL);
CREATE TABLE IF NOT EXISTS held_bill (bill_no varchar(20) NOT NULL, bill_date date NOT NULL, resubmission boolean NOT NULL, company_code varchar(20) NOT NULL, tpa_code varchar(20) NOT NULL);

-- Masters the claims name.
CREATE TABLE IF NOT EXISTS speciality (sp_code varchar(20) PRIMARY KEY, spc_desc varchar(100) NOT NULL);
CREATE TABLE IF NOT EXISTS doctor (doc_code varchar(20) PRIMARY KEY, doc_name varchar(100) NOT NULL, sp_code varchar(20) REFERENCES speciality, doc_regno varchar(50), doc_mobile varchar(20), reg_exp_date date);
CREATE TABLE IF NOT EXISTS multi_hospital (mhcode varchar(20) PRIMARY KEY, clinicname varchar(100) NOT NULL);
CREATE TABLE IF NOT EXISTS customer (cu_code varchar(20) PRIMARY KEY, cuc_name varchar(100) NOT NULL);
CREATE TABLE IF NOT EXISTS denial (denial_code varchar(20) PRIMARY KEY, category varchar(50) NOT NULL);

-- Claim lines and their remittances, numbered from 1 in the order they came.
CREATE TABLE IF NOT EXISTS claim_line (line_id serial PRIMARY KEY, bill_no varchar(20) NOT NULL, bill_date date NOT NULL, doc_code varchar(20), module varchar(2) NOT NULL, mh_code varchar(20), cu_code varchar(20), net_amount numeric(14,2) NOT NULL);
CREATE TABLE IF NOT EXISTS remittance (line_id int NOT NULL REFERENCES claim_line, rem_no int NOT NULL, rem_date date NOT NULL, paid numeric(14,2) NOT NULL, rejected numeric(14,2) NOT NULL, denial_code varchar(20));

-- A row per remittance of a claim line, marked as the line's first (initial) and latest (final).
CREATE OR REPLACE VIEW claim_remittance AS
SELECT c.bill_no, c.bill_date, c.doc_code, c.module, c.mh_code, c.cu_code, c.net_amount,
       r.rem_date, r.paid, r.rejected, r.denial_code, d.category, s.sp_code, s.spc_desc,
       r.rem_no = min(r.rem_no) OVER w AS is_initial, r.rem_no = max(r.rem_no) OVER w AS is_final
FROM claim_line c JOIN remittance r ON r.line_id = c.line_id
LEFT JOIN denial d ON d.denial_code = r.denial_code
LEFT JOIN doctor doc ON doc.doc_code = c.doc_code
LEFT JOIN speciality s ON s.sp_code = doc.sp_code
WINDOW w AS (PARTITION BY c.line_id);
