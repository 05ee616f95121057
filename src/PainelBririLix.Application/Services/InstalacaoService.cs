/*
 * Declares an installation service class that implements IInstalacaoService and holds no members
 * of its own here.
 */
using Microsoft.Extensions.Logging;
using PainelBririLix.Application.Interfaces;
using PainelBririLix.Application.Services;
using PainelBririLix.Application.Session;
using PainelBririLix.Application.DTOs;


namespace PainelBririLix.Application.Services;

public class InstalacaoService : IInstalacaoService
{

}
