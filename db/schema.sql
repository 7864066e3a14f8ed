-- Schema of the sample-collection page (PostgreSQL). Loaded into a fresh database before the seed.
CREATE TABLE hospital (ho_code text PRIMARY KEY, hoc_name text NOT NULL, hoc_sampacceptauth char(1) NOT NULL DEFAULT 'N');
CREATE TABLE lab_outlet (lb_code text PRIMARY KEY, ho_code text NOT NULL REFERENCES hospital, lbc_name text NOT NULL);
CREATE TABLE lab_parameter (
    ho_code text NOT NULL REFERENCES hospital, lb_code text NOT NULL REFERENCES lab_outlet,
    lpc_screquired text, lpc_worklistrequired text, lpc_bacodeqtyfromprogroup text, lpc_groupwiseview text,
    lpc_sampnogentype text, lpc_diagnosticcenter text, lpn_frmdatebeforecrndate int NOT NULL DEFAULT 0,
    PRIMARY KEY (ho_code, lb_code));
CREATE TABLE lab_setting (name text PRIMARY KEY, value text NOT NULL);
CREATE TABLE app_user (user_code text PRIMARY KEY, ho_code text NOT NULL REFERENCES hospital, user_name text NOT NULL UNIQUE,
    usc_password text NOT NULL); -- hex SHA-256 of the password
CREATE TABLE user_right (ho_code text NOT NULL REFERENCES hospital, user_code text NOT NULL REFERENCES app_user,
    app_code text NOT NULL, mod_type text NOT NULL, right_name text NOT NULL, PRIMARY KEY (ho_code, user_code, app_code, mod_type, right_name));
CREATE TABLE doctor (do_code text PRIMARY KEY, doc_name text NOT NULL);
CREATE TABLE patient (pt_no text PRIMARY KEY, prefix text, ptc_name text NOT NULL, ptc_sex char(1), ptd_dob date NOT NULL,
    ptc_pttype text, ptc_servno text, ptc_mobile text, do_code text REFERENCES doctor,
    ptn_vldiseases int NOT NULL DEFAULT 0, ptn_cndiseases int NOT NULL DEFAULT 0);
CREATE TABLE nursing_station (ns_code text PRIMARY KEY, ho_code text NOT NULL REFERENCES hospital, nsc_desc text NOT NULL);
CREATE TABLE procedure_group (pg_code text PRIMARY KEY, pgc_desc text NOT NULL, pgc_alias text, pg_sampch text, pgn_defabarcodeqty int NOT NULL DEFAULT 1);
CREATE TABLE user_procedure_group (user_code text REFERENCES app_user, pg_code text REFERENCES procedure_group, PRIMARY KEY (user_code, pg_code));
CREATE TABLE sample_type (sm_code text PRIMARY KEY, smc_desc text NOT NULL, smc_samplechar text);
CREATE TABLE container (pp_code text PRIMARY KEY, ppc_container text NOT NULL);
-- Procedures and their sub-tests alike; a bill's test lines name the procedure, the sub-group and the sub-test.
CREATE TABLE procedure (pd_code text PRIMARY KEY, pdc_desc text NOT NULL, pdc_alias text, pg_code text REFERENCES procedure_group,
    sm_code text REFERENCES sample_type, pp_code text REFERENCES container, pdc_barcodechar text, pdc_posttest char(1) NOT NULL DEFAULT 'N',
    pdn_duration int, pdc_durtype char(1), lb_code text REFERENCES lab_outlet);
CREATE TABLE work_group (wg_code text PRIMARY KEY, ho_code text NOT NULL REFERENCES hospital, lb_code text NOT NULL REFERENCES lab_outlet,
    wgc_desc text NOT NULL, wgc_startchar text NOT NULL, wgn_lastno int NOT NULL DEFAULT 0);
CREATE TABLE work_group_test (wg_code text REFERENCES work_group, pd_code text REFERENCES procedure, PRIMARY KEY (wg_code, pd_code));
CREATE TABLE bill (bmc_slno serial PRIMARY KEY, bm_no text NOT NULL, ho_code text NOT NULL REFERENCES hospital, bmd_date timestamp NOT NULL,
    bmc_ipop char(1) NOT NULL, bmc_cacr char(1) NOT NULL, bmc_er char(1) NOT NULL DEFAULT 'N', pt_no text NOT NULL REFERENCES patient,
    bmc_ptcode text, ns_code text REFERENCES nursing_station, do_code text REFERENCES doctor, bmc_remark text);
CREATE TABLE bill_test (bmc_slno int NOT NULL REFERENCES bill, bmc_cnt int NOT NULL, pd_code text NOT NULL REFERENCES procedure,
    tsc_main_pdcodesub text NOT NULL REFERENCES procedure, tsc_pdcodesub text NOT NULL REFERENCES procedure, tsc_urgent char(1),
    tsc_testoutside char(1) NOT NULL DEFAULT 'N', tsc_testoutsideremarks text, tsc_entered char(1) NOT NULL DEFAULT 'N',
    PRIMARY KEY (bmc_slno, bmc_cnt));
CREATE TABLE consolidated_bill (opc_slno text PRIMARY KEY, bmc_slno int NOT NULL REFERENCES bill);
CREATE SEQUENCE sample_no_seq START 1001;
CREATE TABLE sample_collection (bmc_slno int NOT NULL, bmc_cnt int NOT NULL, smc_tscpdcode text NOT NULL REFERENCES procedure,
    smc_slno text NOT NULL, smc_date timestamp NOT NULL, smc_marked char(1) NOT NULL DEFAULT 'N', smc_user text NOT NULL, smc_outlet text REFERENCES lab_outlet,
    smc_machine text, smc_accepted char(1) NOT NULL DEFAULT 'N', smc_acceptuser text, smc_acceptdate timestamp,
    wg_code text REFERENCES work_group, smc_worklistno text,
    PRIMARY KEY (bmc_slno, bmc_cnt), FOREIGN KEY (bmc_slno, bmc_cnt) REFERENCES bill_test);
CREATE TABLE sample_deletion (sd_id serial PRIMARY KEY, bmc_slno int NOT NULL, bmc_cnt int NOT NULL, pd_code text, smc_tscpdcode text,
    smc_slno text NOT NULL, smc_date timestamp, sdc_remarks text, sdc_user text, sdc_username text, sdc_machine text, pt_no text,
    ptc_name text, sdc_samplename text, sdc_appname text, sdd_date timestamp NOT NULL DEFAULT now());
-- The label printer reads its labels from here.
CREATE TABLE barcode_queue (bq_id serial PRIMARY KEY, bqc_sampleno text, bqc_billno text, bmc_slno text, pt_no text, bqc_ptname text,
    bqc_age text, bqc_gender text, bqc_billtype text, bqc_ptype text, bqc_samplechar text, bqc_sampletype text, bqd_sampledate timestamp,
    bqc_servno text, bqc_docname text, bqn_copies int, bqc_user text, bqd_queued timestamp NOT NULL DEFAULT now(), bqc_printed char(1) NOT NULL DEFAULT 'N');
CREATE TABLE allergy (pt_no text NOT NULL REFERENCES patient, alc_type char(1) NOT NULL, alc_desc text NOT NULL);
CREATE TABLE visit (vsc_slno text PRIMARY KEY, pt_no text NOT NULL REFERENCES patient, vsd_date timestamp NOT NULL);
