-- Example settings and users of the asset web service, over the example assets
-- (stubs/SqlClient/schema/example.sql): the agents' code agent-code; new computers made on their
-- first contact, named by the template's "Computer name" property; uploads loaded from
-- /tmp/detections; the console allowed; jana (password secret) and the domain account CORP\petr
-- (password in the site's App_Data/ad-accounts.txt) in asset management; a software detection
-- asked of PC-01.
insert into tProperty (sProperty, sPropertyValue, iPropertyValue) values
    ('AssetManagement.WebServiceAgentAuthCode', 'agent-code', null),
    ('AssetManagement.Agent.CreateNewComputers', null, 1),
    ('AssetManagement.WebService.AllowConsoleConnection', null, 1),
    ('AMAgent.AutoUpdate', null, 1);
insert into tblProperty (lintNodeId, lintKindId)
    select n.intNodeId, k.intKindId from tblNode n, tblKind k where n.txtName = 'Computer' and k.intKindCode = 3;
insert into Server (AutoLoadFolder, AutoLoadActive, IsMimerexService) values ('/tmp/detections', 1, 1);
insert into tPerson (sPersonName, sPersonLogin, sPersonPassword, bPersonADAccount) values
    ('Jana', 'jana', 'EGkalVnmx3bJgGtJWicN38ZrZPaD6OfBuSzxpMaF3S+olv9BAvLUZycZKrxYPjeQ', 0),
    ('Petr', 'CORP\petr', null, 1);
insert into tPersonRole (iPersonId, sModule, sRole)
    select iPersonId, 'AM', 'Administrator' from tPerson where sPersonLogin in ('jana', 'CORP\petr');
insert into tblDetect (lintDetectKindId, lintComputerNodeId, dteRqCreated)
    select 2, intNodeId, getutcdate() from tblNode where txtName = 'PC-01';
insert into tblDetectOpts (lintDetectId, lintDetectMethodId, bolSwFull, txtSwInclude) values (lastval(), 7, 0, 'C:\Program Files');
