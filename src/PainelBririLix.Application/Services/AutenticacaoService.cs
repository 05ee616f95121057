/*
 * Declares an authentication service class that implements IAutenticacaoService and holds no
 * members of its own.
 */
using Microsoft.Extensions.Logging;
using PainelBririLix.Application.DTOs;
using PainelBririLix.Application.Interfaces;
using PainelBririLix.Application.Session;


namespace PainelBririLix.Application.Services;

public class AutenticacaoService : IAutenticacaoService
{

}
