-- The database of the permission system that the reports read, in its plainest working form for
-- PostgreSQL (schema dbo). Views whose definition the code does not show are plain tables of their columns.

-- Tables (one column a line, leading commas).
CREATE TABLE dbo.message (
  msgid integer
, msgclsid integer
, msgsubclsid integer
, msgtypid integer
, msgsubtypid integer
, msgsrcid integer
, state integer
, currentdesignationid integer
, msgcreatedt timestamp
, statusreason integer
, lastmodified timestamp
);

CREATE TABLE dbo.message$actionitem (
  actionid integer
, details varchar(500)
, startdate timestamp
, enddate timestamp
, actionstatus integer
);

CREATE TABLE dbo.message_flow (
  flowid integer
, msgid integer
, remarks varchar(500)
, inwarddate timestamp
, outwarddate timestamp
, msgflowsrcid integer
);

CREATE TABLE dbo.bppmc_templateproposals (
  proposalid integer
, docid integer
, actionid integer
, bcpno varchar(50)
, tempno varchar(50)
, inwarddate timestamp
, deid integer
, dename varchar(100)
, eeid integer
, eename varchar(100)
, biid integer
, plotno varchar(50)
, hissano varchar(50)
, tikano varchar(50)
, gutno varchar(50)
, ctsno varchar(50)
, finalplotno varchar(50)
, casedept varchar(20)
, casetrack varchar(20)
, areacode integer
, casetype varchar(50)
, proposaltype varchar(50)
, plotarea numeric
, approvaldate timestamp
, applicantname varchar(200)
, architecttypename varchar(100)
, revno integer
, proposalstatus integer
, ownerfname varchar(100)
, ownermname varchar(100)
, ownerlname varchar(100)
, owneraddrress varchar(500)
, wardid integer
, parentproposalid integer
, totalfsi numeric
);

CREATE TABLE dbo.bppmc_templatesanctions (
  proposalid integer
, ccno varchar(50)
, tenaments integer
, residentialarea numeric
, nonresidentialarea numeric
, profoffices integer
, offices integer
, shops integer
, units integer
);

CREATE TABLE dbo.record$holiday (
  holidaydate timestamp
);

CREATE TABLE dbo.orgperson__info (
  id integer
);

CREATE TABLE dbo.message$document (
  docid integer
);

CREATE TABLE dbo.message_flow_target (
  msgid integer
, flowid integer
, targetid integer
, targetpostid integer
, responderactive integer
);

CREATE TABLE dbo.person (
  personid integer
, name varchar(100)
, postid integer
);

CREATE TABLE dbo.designation (
  designationid integer
, designationname varchar(100)
);

CREATE TABLE dbo.record$location (
  locationid integer
, locationname varchar(100)
, locationshortname varchar(20)
, parentlocationid integer
);

CREATE TABLE dbo.ellano_templateproposals (
  proposalid integer
, bcpno varchar(50)
, areacode integer
, architectid integer
, inwarddate timestamp
);

CREATE TABLE dbo.bppmc_plintcertificate (
  proposalid integer
, pccno varchar(50)
, pccdate timestamp
, certificatetype integer
, applicationtype integer
, partno varchar(20)
, partdesc varchar(200)
, plintharea numeric
);

CREATE TABLE dbo.bp_colony_plots (
  plotid integer
, landuse integer
);

CREATE TABLE dbo.bp_misc (
  id integer
, parentid integer
);

CREATE TABLE dbo.mst_postarea (
  locationid integer
, postid integer
);

CREATE TABLE dbo.mst_post (
  id integer
, postname varchar(100)
, orderreferance integer
, designationid integer
, status integer
);

CREATE TABLE dbo.templocation (
  zoneid integer
, wardid integer
, zonename varchar(100)
, wardname varchar(100)
);

CREATE TABLE dbo.bp_proposal_annexurea1 (
  proposalid integer
, subdivisionlayoutdate timestamp
);

CREATE TABLE dbo.bppmc_prevsanctiondata (
  proposalid integer
, prevsanctionid integer
, totalbuilduparea numeric
);

-- Views (plain tables).
CREATE TABLE dbo.vw_recordlocation (
  locationid integer
, locationname varchar(100)
, locationshortname varchar(20)
);

CREATE TABLE dbo.vw_efficiency (
  area integer
, bcpno varchar(50)
, dename varchar(100)
, eename varchar(100)
, deid integer
, eeid integer
, casetrack varchar(20)
, casedept varchar(20)
, proposaltype varchar(50)
, totalcasesapproved integer
, timetakenforapproval integer
, timetakenforapprovalincholiday integer
, holidays integer
, approveddate timestamp
, proposalinwarddate timestamp
, sanctiondate timestamp
);

CREATE TABLE dbo.vw_challanrevenuereport (
  monthyear varchar(20)
, monthyearint integer
, ri23 numeric
, ri23a numeric
, ri23b numeric
, ri23c numeric
, architectid integer
, casedept varchar(20)
, casetrack varchar(20)
, casetype varchar(50)
, proposaltype varchar(50)
, proposedproject varchar(50)
, challantype integer
, areacode integer
, plotarea numeric
, approvaldate timestamp
, inwarddate timestamp
, ccdate timestamp
, ccno varchar(50)
, challandate timestamp
, paymentdate timestamp
);

CREATE TABLE dbo.vw_architectwisesummaryreport (
  proposalid integer
, bcpno varchar(50)
, inwarddate timestamp
, locationname varchar(100)
, applicantname varchar(200)
, architectid integer
, architectname varchar(100)
, architecttype integer
, proposalstatus integer
, wardid integer
, areacode integer
, proposaltype varchar(50)
, casetype varchar(50)
, plotno varchar(50)
, finalplotno varchar(50)
, hissano varchar(50)
, ctsno varchar(50)
, tikano varchar(50)
, gutno varchar(50)
, deid integer
, dename varchar(100)
, eeid integer
, eename varchar(100)
);

CREATE TABLE dbo.vw_architectwisesummary (
  architectid integer
, architectname varchar(100)
, registrationno varchar(50)
, relievingdate timestamp
, personclsid integer
, personsubclsid integer
, totalinbox integer
, totalpending integer
, totalscrutinized integer
, totaldwgverified integer
, totaldwgnotinformat integer
, totaldwgrejected integer
, totalinprocess integer
, totalrejected integer
, totalplanapproved integer
, totalapproved integer
, inwarddate timestamp
);

CREATE TABLE dbo.vw_pendingproposals (
  areacode integer
, locationname varchar(100)
, wardid integer
, locatedat integer
, inwarddate timestamp
, builtuparea numeric
, areabelow2000 integer
, areaabove2000 integer
, clerkid integer
, msid integer
, jeid integer
, aeid integer
, deid integer
, dycpid integer
, dyceid integer
, atpoid integer
, dycoid integer
, ceid integer
, coid integer
, clerk integer
, ms integer
, je integer
, ae integer
, aeje integer
, de integer
, dcrcell integer
, dycp integer
, dyce integer
, atpo integer
, tpo integer
, dyco integer
, ac integer
, ce integer
, co integer
, comm integer
);

CREATE TABLE dbo.viewinwardcaseimc (
  proposalid integer
, bcpno varchar(50)
, inwarddate varchar(10)
, areaname varchar(100)
, ownername varchar(200)
, architecttypename varchar(100)
, propaddr varchar(500)
, zone integer
, ward integer
, casetype varchar(50)
, casetypeid integer
, proposaltype integer
, plotarea numeric
, proposalstatus integer
, status varchar(50)
, sanctiontype integer
);

CREATE TABLE dbo.vw_senioritylist (
  proposalid integer
, docid integer
, flowid integer
, targetid integer
, msgsubtypid integer
, wardid integer
, areacode integer
, sector integer
, postid integer
, designationid integer
, designationname varchar(100)
, officername varchar(100)
, bcpno varchar(50)
, tempno varchar(50)
, autodcrrunkey varchar(50)
, casetrack varchar(20)
, casetype varchar(50)
, proposaltype integer
, proposedproject varchar(50)
, proposalstatus integer
, statusreason integer
, ownerfname varchar(100)
, owneraddrress varchar(500)
, ownerpeth integer
, pahmname varchar(100)
, pahlname varchar(100)
, pahpeth varchar(100)
, pahaddress varchar(500)
, architecttypename varchar(100)
, plotno varchar(50)
, finalplotno varchar(50)
, hissano varchar(50)
, ctsno varchar(50)
, tikano varchar(50)
, gutno varchar(50)
, plintharea numeric
, plotarea numeric
, inwarddate timestamp
, msgcreatedt timestamp
, subdivisionlayoutdate timestamp
, approvaldate timestamp
, sentdate timestamp
, remarks varchar(500)
);

CREATE TABLE dbo.vw_completingfilesreport (
  personid integer
, name varchar(100)
, designationid integer
, designationname varchar(100)
, areacode integer
, locationname varchar(100)
, msgsubtypid integer
, plotarea numeric
, inwarddate timestamp
, totalinward integer
, totalinprocess integer
, totalrejected integer
, totalscrutinized integer
, totscrutinypending integer
, totaldwgverified integer
, totalfaild integer
, docnotreceive integer
, totalapproved integer
, totalnotinformat integer
, totalonhold integer
);

CREATE TABLE dbo.vw_summeryreport (
  wardid integer
, areacode integer
, inwarddate timestamp
, totalinward integer
, totalnotapproved integer
, totalsendtolpa integer
, totalfaild integer
, totalapproved integer
, totalinprocess integer
, totalsanctioned integer
, totalnotinformat integer
, totalonhold integer
, totaldocreceive integer
);

CREATE TABLE dbo.vw_filesummeryreport (
  wardid integer
, areacode integer
, subdivisionlayoutdate timestamp
, totalinward integer
, totalnotapproved integer
, totalapproved integer
, totaldocreceive integer
);

CREATE TABLE dbo.vw_dayscount (
  docid integer
, wardid integer
, inwarddate timestamp
, totalinward integer
, totinprocess integer
, totalin10days integer
, totaln15days integer
, totaln30days integer
, totaln45days integer
, totaln60days integer
, totalnabove60days integer
);

-- Functions.
-- getHoliday: the number of holidays between the two dates, whichever comes first.
CREATE FUNCTION dbo.getholiday(timestamp, timestamp) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT count(*)::int FROM dbo.record$holiday
  WHERE holidaydate::date BETWEEN least($1, $2)::date AND greatest($1, $2)::date $$;

-- isWorkingDay: the date itself, or the first day after it that is no holiday.
CREATE FUNCTION dbo.isworkingday(timestamp) RETURNS timestamp LANGUAGE sql STABLE AS $$
  SELECT min(d) FROM generate_series($1, $1 + interval '366 days', interval '1 day') d
  WHERE NOT EXISTS (SELECT 1 FROM dbo.record$holiday h WHERE h.holidaydate::date = d::date) $$;

-- getPropertyAddress: the proposal's plot numbers that are filled in, then the name of its area.
CREATE FUNCTION dbo.getpropertyaddress(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT concat_ws(', ', 'Plot No. ' || nullif(trim(p.plotno), ''), 'Final Plot No. ' || nullif(trim(p.finalplotno), '')
    , 'Hissa No. ' || nullif(trim(p.hissano), ''), 'CTS No. ' || nullif(trim(p.ctsno), '')
    , 'Tika No. ' || nullif(trim(p.tikano), ''), 'Gut No. ' || nullif(trim(p.gutno), ''), rl.locationname)::varchar
  FROM dbo.bppmc_templateproposals p LEFT JOIN dbo.record$location rl ON rl.locationid = p.areacode
  WHERE p.proposalid = $1 LIMIT 1 $$;

-- Procedures (set-returning functions). Date arguments are strings (month/day/year); NULL or '' is open.
-- USP_TempJESummaryReport(@PersonID, @Areacode, @frmDt, @ToDt): per area (one code, a comma list, or ''
-- for all), the proposals inwarded in the range whose message was sent to the person, by status
-- (1 in process, 2 rejected, 3 approved).
CREATE FUNCTION dbo.usp_tempjesummaryreport(integer, varchar, varchar, varchar)
RETURNS TABLE(areacode integer, locationname varchar, totalinward bigint, totalinprocess bigint, totalrejected bigint, totalapproved bigint)
LANGUAGE sql STABLE AS $$
  SELECT p.areacode, rl.locationname, count(*), count(*) FILTER (WHERE p.proposalstatus = 1)
    , count(*) FILTER (WHERE p.proposalstatus = 2), count(*) FILTER (WHERE p.proposalstatus = 3)
  FROM dbo.bppmc_templateproposals p LEFT JOIN dbo.record$location rl ON rl.locationid = p.areacode
  WHERE EXISTS (SELECT 1 FROM dbo.message_flow_target t WHERE t.msgid = p.docid AND t.targetid = $1)
    AND (coalesce($2, '') = '' OR p.areacode::text = ANY (string_to_array(replace($2, ' ', ''), ',')))
    AND p.inwarddate >= coalesce(nullif($3, '')::date, '1900-01-01')
    AND p.inwarddate < coalesce(nullif($4, '')::date, localtimestamp::date) + 1
  GROUP BY p.areacode, rl.locationname ORDER BY rl.locationname $$;

-- USP_GetNOCPendencyReport(@frmDt, @ToDt): the proposals inwarded in the range that are still in
-- process (status 1), with the days they have been pending, oldest first.
CREATE FUNCTION dbo.usp_getnocpendencyreport(varchar, varchar)
RETURNS TABLE(proposalid integer, bcpno varchar, inwarddate timestamp, areacode integer, locationname varchar, applicantname varchar, dayspending integer)
LANGUAGE sql STABLE AS $$
  SELECT p.proposalid, p.bcpno, p.inwarddate, p.areacode, rl.locationname, p.applicantname, localtimestamp::date - p.inwarddate::date
  FROM dbo.bppmc_templateproposals p LEFT JOIN dbo.record$location rl ON rl.locationid = p.areacode
  WHERE p.proposalstatus = 1
    AND p.inwarddate >= coalesce(nullif($1, '')::date, '1900-01-01')
    AND p.inwarddate < coalesce(nullif($2, '')::date, localtimestamp::date) + 1
  ORDER BY p.inwarddate, p.proposalid $$;

-- USP_NocPendencyAbstract(@frmDt, @ToDt): the same pending proposals counted per area, by days pending.
CREATE FUNCTION dbo.usp_nocpendencyabstract(varchar, varchar)
RETURNS TABLE(areacode integer, locationname varchar, totalpending bigint, upto30days bigint, days31to60 bigint, above60days bigint)
LANGUAGE sql STABLE AS $$
  SELECT r.areacode, r.locationname, count(*), count(*) FILTER (WHERE r.dayspending <= 30)
    , count(*) FILTER (WHERE r.dayspending BETWEEN 31 AND 60), count(*) FILTER (WHERE r.dayspending > 60)
  FROM dbo.usp_getnocpendencyreport($1, $2) r
  GROUP BY r.areacode, r.locationname ORDER BY r.locationname $$;
