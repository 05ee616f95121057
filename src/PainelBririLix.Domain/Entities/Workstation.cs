namespace PainelBririLix.Domain.Entities;

public class Workstation
{
}
